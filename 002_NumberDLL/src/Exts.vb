Imports System.Runtime.CompilerServices

''' <summary>
''' Contains all Number extensions that have been ported to 3.5 so must be prefixed using the Number. call
''' </summary>
''' <remarks></remarks>
Public Module Exts

    ''' <summary>
    ''' Returns the number of decimal places the number has
    ''' </summary>
    ''' <param name="X">The Number to be evaluated</param>
    ''' <returns>A integer number of decimal places (0 if whole)</returns>
    ''' <remarks></remarks>
    <Extension()> _
    Public Function DecimalPlaces(ByVal X As Number) As Object
        ' Lets a Number call x.DecimalPlaces() directly; the count comes back typed as Object.
        Return Number.DecimalPlaces(X)
    End Function

End Module
