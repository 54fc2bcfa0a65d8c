Imports System.Runtime.CompilerServices

''' <summary>
''' Contains all Number extensions that have not been ported to 3.5 so can make use of the direct call.
''' </summary>
''' <remarks>Obviously some developers may find some of these unseemly so are optional</remarks>
Public Module Ext

    ''' <summary>
    ''' Direct call from a Number itself x.Abs instead of Number.Abs(x)
    ''' </summary>
    ''' <param name="x">Implicit extension for the Number x</param>
    ''' <returns>The absolute value of X</returns>
    <Extension()> _
    Public Function Abs(ByVal x As Number) As Number
        ' A non-negative x comes back as the same instance, not a copy.
        Return Number.Abs(x)
    End Function

    ''' <summary>
    ''' Returns the sign of a number (same as Number.Sign)
    ''' </summary>
    ''' <param name="x">The number to be tested</param>
    ''' <returns>+1 if positive, -1 if negative</returns>
    Public Function Sign(ByVal x As Number) As Number
        ' This function has no Extension attribute, so it is called as Sign(x), not x.Sign().
        ' Nothing throws NumberException.
        Return Number.Sign(x)
    End Function

End Module
