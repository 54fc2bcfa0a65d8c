Imports System.Numerics
Imports System.Runtime.Serialization
Imports System.Text.RegularExpressions

''' <summary>
''' Number class that supports + - * ^..Works in a similar way to the primitive types such as integer etc
''' </summary>
<Serializable()> _
Public Class Number
    Implements ICloneable
    Implements IComparable(Of Number)
    Implements IComparer(Of Number)

#Region "Member variables"

    ''' <summary>
    ''' The value held is mD divided by 10 to the power mR, so mD 1250 with mR 2 is 12.50.
    ''' Trailing zeros are not removed, so equal values can carry different mR, and every binary
    ''' operator first aligns the two scales.
    ''' </summary>
    Protected mD As BigInteger = New BigInteger
    Protected mR As Integer

#End Region

#Region "CLONING"

    ''' <summary>
    ''' Copies the instance by value (making a clone)
    ''' </summary>
    Public Function Clone() As Object Implements System.ICloneable.Clone
        ' Returns a separate Number built by a serialize and deserialize round trip, so
        ' changes to the copy do not reach this instance.
        Return CloneObject(Me)
    End Function

    ''' <summary>
    ''' Makes a clone of an object (to get around the byRef nature of cloning)
    ''' </summary>
    ''' <typeparam name="T">The Object type to be cloned</typeparam>
    ''' <param name="obj">The object to be cloned</param>
    ''' <returns>A clone of type T </returns>
    Protected Friend Overloads Shared Function CloneObject(Of T)(ByVal obj As T) As T
        ' Clones the object
        Dim ms As New IO.MemoryStream(1024)
        Dim serializer As New DataContractSerializer(GetType(T))
        serializer.WriteObject(ms, obj)
        ' The stream must be rewound after writing, or ReadObject would start reading at its
        ' end.
        ms.Seek(0, IO.SeekOrigin.Begin)
        CloneObject = CType(serializer.ReadObject(ms), T)
        ms.Close()
    End Function

#End Region

#Region "Compare Functions"

    ''' <summary>
    ''' Standard Comparison Between 2 Numbers
    ''' </summary>
    ''' <param name="A">A number to be compared</param>
    ''' <param name="B">A number to be compared</param>
    ''' <returns>0 if equal, -1 if A&lt;B or 1 if A>B </returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal A As Number, ByVal B As Number) As Integer Implements System.Collections.Generic.IComparer(Of Number).Compare

        ' Pads the mantissa with fewer decimal places with zeros until both scales match, then
        ' compares the mantissas. Example: 1.5 (15, 1) against 1.25 (125, 2) compares 150 with
        ' 125 and returns 1. A or B being Nothing throws.
        Select Case A.mR - B.mR
            Case Is < 0 : Dim N As New Number(BigInteger.Parse(A.mD.ToString & New String("0", -(A.mR - B.mR))), B.mR) : Return N.mD.CompareTo(B.mD)
            Case 0 : Return A.mD.CompareTo(B.mD)
            Case Else : Dim N As New Number(BigInteger.Parse(B.mD.ToString & New String("0", A.mR - B.mR)), A.mR) : Return A.mD.CompareTo(N.mD)
        End Select
    End Function

    ''' <summary>
    ''' IsComparable method also used for &lt; and > operators
    ''' </summary>
    ''' <param name="other">Number to compare to (Best done using &lt; > operators)</param>
    ''' <returns>Integer result of comparison</returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal other As Number) As Integer Implements System.IComparable(Of Number).CompareTo
        Return Compare(Me, other)
    End Function

#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns the number of decimal places the number has
    ''' </summary>
    ''' <param name="x">The Number to be evaluated</param>
    ''' <returns>A integer number of decimal places (0 if whole)</returns>
    ''' <remarks></remarks>
    Public Shared Function DecimalPlaces(ByVal x As Number)
        ' FPart renders as "0.ddd", so two characters are dropped for the "0." prefix: 3.125
        ' gives "0.125" and 3, and a whole number gives "0" and 0.
        Dim strN As String = (Number.FPart(x)).ToString
        Return If(strN.Count < 2, 0, strN.Count - 2)

    End Function

    ''' <summary>
    ''' Performs the Absolute Function x >= zero (x) : x &lt; zero (zero - x)
    ''' </summary>
    ''' <param name="x">The number to get the absolute value of</param>
    ''' <returns>The absolute value of X</returns>
    ''' <remarks></remarks>
    Public Shared Function Abs(ByVal x As Number) As Number
        ' A non-negative x is returned as the same instance, not a copy.
        Return If(x >= Number.Zero, x, Number.Zero - x)
    End Function

    ''' <summary>
    ''' Returns a value to indicate the sign of the number
    ''' </summary>
    ''' <param name="x">The Number to get the sign of</param>
    ''' <returns>-1 if negative, 0 if zero or +1 if positive</returns>
    ''' <remarks></remarks>
    Public Shared Function Sign(ByVal x As Number) As Number
        ' Is is used here because the = operator dereferences both operands and would throw on
        ' Nothing.
        If x Is Nothing Then Throw New NumberException
        Select Case x
            Case Is < Zero : Return Number.MinusOne
            Case Is = Zero : Return Number.Zero
            Case Else : Return Number.One
        End Select
    End Function

    ''' <summary>
    ''' Number to the power of another Number
    ''' </summary>
    ''' <param name="X">Number place to be evaluated</param>
    ''' <param name="N">The Index on the Number place to be evaluated</param>
    ''' <returns>A number of X to the power N</returns>
    ''' <remarks></remarks>
    <Obsolete("This method has been supersided by Number.Exp.")> _
    Public Shared Function PowerOf(ByVal X As Number, ByVal N As Number) As Number
        ' An N of zero or below gives 1.
        If N <= Number.Zero Then Return Number.One
        Dim One As Number = Number.One
        Dim OverRollTotal As Number = X
        ' Each pass multiplies once more, so N = 3 returns X * X * X. Subtraction builds a new
        ' Number, so the caller's N is left unchanged.
        While N > One

            OverRollTotal *= X

            N -= One
        End While
        Return OverRollTotal
    End Function

    ''' <summary>
    ''' Number to the power of another Integer
    ''' </summary>
    ''' <param name="x">Number place to be evaluated</param>
    ''' <param name="y">Number place index to be evaluated</param>
    ''' <returns>result x ^ y</returns>
    ''' <remarks>Only works on whole numbers so will return nothing for non whole inputs</remarks>
    Public Shared Function Exp(ByVal x As Number, ByVal y As Number) As Number

        ' Wholeness is judged from the text, and ToString drops trailing fraction zeros, so
        ' 4.00 counts as whole. A negative or fractional y gives Nothing rather than an
        ' exception.
        If IsWhole(y) Then

            If y < Zero Then Return Nothing
            If y = Zero Then Return One
            If y = One Then Return x

            ' x^y is (x^(y/2))^2, times x once more when y is odd, so only about log2(y)
            ' levels of recursion are needed. Example y = 5: A = 2, B = x^2, result B * B * x.
            Dim A As Number = Number.IPart(Number.Halve(y))
            Dim B As Number = Exp(x, A)

            If Number.IsEven(y) Then Return B * B Else Return B * B * x

        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a new Number with the value zero
    ''' </summary>
    ''' <returns>The Number 0</returns>
    ''' <remarks></remarks>
    Public Shared Function Zero() As Number
        ' Each call builds a fresh instance, so results can be kept without sharing state.
        Return New Number
    End Function

    ''' <summary>
    ''' Returns a new Number with the value one
    ''' </summary>
    ''' <returns>The Number 1</returns>
    ''' <remarks></remarks>
    Public Shared Function One() As Number
        Return New Number("1")
    End Function

    ''' <summary>
    ''' Returns a new Number with the value minus one
    ''' </summary>
    ''' <returns>The Number -1</returns>
    ''' <remarks></remarks>
    Public Shared Function MinusOne() As Number
        Return New Number("-1")
    End Function

    ''' <summary>
    ''' Returns a new Number with the value two
    ''' </summary>
    ''' <returns>The Number 2</returns>
    ''' <remarks></remarks>
    Public Shared Function Two() As Number
        Return New Number("2")
    End Function

    ''' <summary>
    ''' Calculates X! (X factorial)
    ''' </summary>
    ''' <param name="N">The Number to be made factorial</param>
    ''' <returns>The factorial product of X</returns>
    ''' <remarks></remarks>
    Public Shared Function Factorial(ByVal N As Number) As Number
        Dim One As Number = Number.One
        Dim Total As Number = Number.One

        ' Any N of one or below, including zero and negatives, returns 1. N is rebound locally
        ' each pass, so the caller's value is untouched.
        While N > One
            Total *= N
            N -= One
        End While

        Return Total

    End Function

    ''' <summary>
    ''' Reduces the size of a number by 2x (dividing by 2) but accurately and robustly
    ''' </summary>
    ''' <param name="X">The number to be halved in size</param>
    ''' <returns>The number halved</returns>
    ''' <remarks></remarks>
    Public Shared Function Halve(ByVal X As Number) As Number

        ' Long division by 2 on the decimal text, left to right. Carry means the previous
        ' digit was odd, which adds 5 to this digit's half. Example: 37 gives 1 with carry,
        ' then 7 with carry gives 8 with carry, so "18" plus a trailing 5 makes 18.5.
        Dim NewCharacter As Char
        Dim IsDone As Boolean = False
        Dim Carry As Boolean = False
        Dim sAnswer As New Text.StringBuilder

        ' Loop through each digit of the number
        For Each Character As Char In X.ToString
            ' The sign and the decimal point are copied without touching Carry, so a carry
            ' from the last whole digit passes into the first fraction digit: 1.5 gives 0.75.
            Select Case Character
                '   Maintain the sign
                Case "-"c : NewCharacter = Character
                '   Maintain the decimal point
                Case "."c : NewCharacter = Character : IsDone = True
                '   For digits we halve by performing a /2 on each (keeping the remainder for the next digit) digit
                Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                    If Not Carry Then
                        Select Case Character : Case "0"c : NewCharacter = "0"c : Carry = False : Case "1"c : NewCharacter = "0"c : Carry = True : Case "2"c : NewCharacter = "1"c : Carry = False
                            Case "3"c : NewCharacter = "1"c : Carry = True : Case "4"c : NewCharacter = "2"c : Carry = False : Case "5"c : NewCharacter = "2"c : Carry = True : Case "6"c : NewCharacter = "3"c : Carry = False
                            Case "7"c : NewCharacter = "3"c : Carry = True : Case "8"c : NewCharacter = "4"c : Carry = False : Case "9"c : NewCharacter = "4"c : Carry = True
                        End Select
                    Else
                        Select Case Character : Case "0"c : NewCharacter = "5"c : Carry = False : Case "1"c : NewCharacter = "5"c : Carry = True : Case "2"c : NewCharacter = "6"c : Carry = False
                            Case "3"c : NewCharacter = "6"c : Carry = True : Case "4"c : NewCharacter = "7"c : Carry = False : Case "5"c : NewCharacter = "7"c : Carry = True : Case "6"c : NewCharacter = "8"c : Carry = False
                            Case "7"c : NewCharacter = "8"c : Carry = True : Case "8"c : NewCharacter = "9"c : Carry = False : Case "9"c : NewCharacter = "9"c : Carry = True
                        End Select
                    End If
                ' Any other character is dropped from the output.
                Case Else : Continue For
            End Select
            sAnswer.Append(NewCharacter)
        Next


        ' A carry left after the last digit is the half of an odd final digit, so a 5 goes one
        ' place further right, adding a decimal point if none was written: 1 becomes 0.5.
        If Not IsDone Then sAnswer.Append(".")
        If Carry Then sAnswer.Append("5")

        Return New Number(sAnswer.ToString)
    End Function

    ''' <summary>
    ''' Accurately extracts the whole part of a Number
    ''' </summary>
    ''' <param name="x">The Number to extract the whole part from</param>
    ''' <returns>The whole part of x</returns>
    ''' <remarks></remarks>
    Public Shared Function IPart(ByVal x As Number) As Number
        ' Works on the text form. The IP group keeps the sign, so IPart(-3.7) is -3 and
        ' IPart(-0.5) is 0. Returns Nothing when the text does not match.
        Dim matches As MatchCollection = numRegEx.Matches(x.ToString)
        If matches.Count <= 0 Then Return Nothing

        If matches(0).Groups("IP").Success Then Return New Number((matches(0).Groups("IP").Value))
        Return Zero()
    End Function

    ''' <summary>
    ''' Accurately extracts the Fractional part of a Number
    ''' </summary>
    ''' <param name="x">The Number to extract the decimal part from</param>
    ''' <returns>The Fractional part of a Number</returns>
    ''' <remarks></remarks>
    Public Shared Function FPart(ByVal x As Number) As Number
        ' The FP group of a string such as "-1.5" holds only the digits, so FPart(-1.5) is 0.5
        ' with no sign; DecimalPlaces relies on the result rendering with a "0." prefix.
        Dim matches As MatchCollection = numRegEx.Matches(x.ToString)

        If matches.Count <= 0 Then Return Nothing

        If matches(0).Groups("FP").Success Then Return New Number("." & matches(0).Groups("FP").Value)
        Return Number.Zero
    End Function

    ''' <summary>
    ''' Test for a whole number
    ''' </summary>
    ''' <param name="x">A Number to test for whole 'ness'</param>
    ''' <returns>True if a whole number false otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function IsWhole(ByVal x As Number)
        ' ToString has already removed trailing fraction zeros and a bare point, so 2.0 is
        ' treated as whole.
        Dim strN As String = x.ToString
        Return Not strN.Contains(".")
    End Function

    ''' <summary>
    ''' Test for a Number (whole) being even cadinality (sort of).
    ''' True if basically last character is an even digit (incl 0).
    ''' </summary>
    ''' <param name="x">The Number to be tested</param>
    ''' <returns>A boolean true if matches false otherwise</returns>
    ''' <remarks></remarks>
    Public Shared Function IsEven(ByVal x As Number) As Boolean
        Dim matches As MatchCollection = numRegEx.Matches(x.ToString)


        ' Any fractional part makes the result False, even for 2.5; otherwise only the last
        ' integer digit is checked, so the sign does not matter and -14 is even.
        If matches.Count > 0 Then
            If matches(0).Groups("FP").Success Then Return False

            Dim String_Rep As String = matches(0).Groups("IP").Value
            Select Case String_Rep.Last
                Case "0"c, "2"c, "4"c, "6"c, "8"c
                    Return True
            End Select
        End If

        Return False

    End Function

    ''' <summary>
    ''' Makes a number twice in size accurately (robustly)
    ''' </summary>
    ''' <param name="X">The Number to be doubled (x2)</param>
    ''' <returns>A Parsed Number of the input * 2</returns>
    ''' <remarks></remarks>
    Public Shared Function Twice(ByVal X As Number) As Number
        ' Doubles the decimal text right to left, so each digit's carry reaches the next digit
        ' to the left; the result is built by inserting at the front. Example: 75 gives 0 with
        ' carry, then 7 doubled plus carry gives 5 with carry, so "50" and a leading 1 makes
        ' 150.
        Dim NewCharacter As Char
        Dim IsDone As Boolean = False
        Dim Carry As Boolean = False
        Dim sNumber As New Text.StringBuilder

        ' Loop through each digit of the number by reversing it
        For Each Character As Char In New String(X.ToString.Reverse.ToArray())
            Select Case Character
                '   Maintain the sign
                Case "-"c : NewCharacter = Character
                '   Maintain the decimal point
                Case "."c : NewCharacter = Character : IsDone = True
                '   For digits we double by performing a *2 on each (keeping the remainder for the next digit) digit
                Case "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c
                    If Not Carry Then
                        Select Case Character : Case "0"c : NewCharacter = "0"c : Carry = False : Case "1"c : NewCharacter = "2"c : Carry = False : Case "2"c : NewCharacter = "4"c : Carry = False
                            Case "3"c : NewCharacter = "6"c : Carry = False : Case "4"c : NewCharacter = "8"c : Carry = False : Case "5"c : NewCharacter = "0"c : Carry = True : Case "6"c : NewCharacter = "2"c : Carry = True
                            Case "7"c : NewCharacter = "4"c : Carry = True : Case "8"c : NewCharacter = "6"c : Carry = True : Case "9"c : NewCharacter = "8"c : Carry = True
                        End Select
                    Else
                        Select Case Character : Case "0"c : NewCharacter = "1"c : Carry = False : Case "1"c : NewCharacter = "3"c : Carry = False : Case "2"c : NewCharacter = "5"c : Carry = False
                            Case "3"c : NewCharacter = "7"c : Carry = False : Case "4"c : NewCharacter = "9"c : Carry = False : Case "5"c : NewCharacter = "1"c : Carry = True : Case "6"c : NewCharacter = "3"c : Carry = True
                            Case "7"c : NewCharacter = "5"c : Carry = True : Case "8"c : NewCharacter = "7"c : Carry = True : Case "9"c : NewCharacter = "9"c : Carry = True
                        End Select
                    End If
                Case Else : Continue For
            End Select
            sNumber.Insert(0, NewCharacter)
        Next

        ' The sign and point leave Carry untouched, so a final carry is placed after a leading
        ' minus: -75 becomes -150.
        If Carry Then If sNumber(0) = "-" Then sNumber.Insert(1, "1") Else sNumber.Insert(0, "1")

        Return New Number(sNumber.ToString)

    End Function

    ''' <summary>
    ''' Creates an overload for creating a new number out of the mantissa (input value) and the R (number of place values that denote decimal places)
    ''' </summary>
    ''' <param name="X">The mantissa (input number digits without the decimal place)</param>
    ''' <param name="y">The number of decimal places (Integer greater than -1)</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal X As BigInteger, ByVal y As Integer)
        ' No scaling or trimming is done: New Number(125, 2) is 1.25, and New Number(1250, 3)
        ' is the same value.
        mD = X
        mR = y
    End Sub

    ''' <summary>
    ''' Creates an overload for creating a new number out of the string representation of the number (Supports things such as "1.0" etc)
    ''' </summary>
    ''' <param name="s">The number (digits) represented as a string</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal s As String)

        ' Input that the pattern rejects raises NumberException, which TryParse turns into
        ' False.
        Dim matches As MatchCollection = numRegEx.Matches(s)

        If matches.Count = 0 Then Throw New NumberException

        ' Get all the character positions
        Dim pos As Integer = matches(0).Value.IndexOf(".")

        If pos >= 0 Then
            ' Every matched character after the point counts, so "12.50" gives mD 1250 with mR 2,
            ' and "5." gives 5 with mR 0; a trailing line break is not counted.
            mR = matches(0).Value.Length - pos - 1
            If matches(0).Groups("IP").Success Then
                mD = BigInteger.Parse((matches(0).Groups("IP").Value) & (matches(0).Groups("FP").Value))
            Else

                ' The fraction-only pattern captures the point and any sign inside FP, unlike
                ' the other pattern, so they are cut off here: "-.5" gives -5 with mR 1.
                Dim temp As String = matches(0).Groups("FP").Value

                ' negative sign special case with negative fractions
                If temp.StartsWith("-.") Then
                    mD = BigInteger.Parse("-" & temp.Substring(2))
                    mR = temp.Count - 2
                Else
                    mD = BigInteger.Parse(temp.Substring(1))
                    mR = temp.Count - 1
                End If
            End If

        Else ' No decimal place Exists (input standard to preformat out any possible ET_ERRORS
            mR = 0
            mD = BigInteger.Parse(matches(0).Groups("IP").Value)
        End If
    End Sub

    ''' <summary>
    ''' Create a overload for setting both mantissa and decimal places to zero/nothing
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        mD = 0
        mR = 0
    End Sub
    ' Regex for preformatting the inputted numbers
    Protected Friend Shared numRegEx As New Regex("^((?<IP>\-?\d+)|(?<IP>-?\d+)\.(?<FP>\d+)?|(?<FP>\-?\.\d+))$")

#End Region

#Region "Operators"

    ' Operators for deciding which subroutine to call
#Region "Comparison"

    ''' <summary>
    ''' Equal operator for two Numbers
    ''' </summary>
    ''' <param name="A">A number to be tested</param>
    ''' <param name="B">A number to be tested</param>
    ''' <returns>A boolean result as to A = B</returns>
    ''' <remarks>Uses the Basic compare using IsComparable interface</remarks>
    Public Shared Operator =(ByVal A As Number, ByVal B As Number) As Boolean
        ' Comparing with Nothing on either side throws, since CompareTo dereferences both
        ' operands; the other comparison operators behave the same.
        Select Case A.CompareTo(B)
            Case 0 : Return True
            Case Else : Return False
        End Select
    End Operator

    ''' <summary>
    ''' Not Equal operator for two Numbers
    ''' </summary>
    ''' <param name="A">A number to be tested</param>
    ''' <param name="B">A number to be tested</param>
    ''' <returns>A boolean result as to A &lt;> B</returns>
    ''' <remarks>Uses the Basic compare using IsComparable interface</remarks>
    Public Shared Operator <>(ByVal A As Number, ByVal B As Number) As Boolean
        Select Case A.CompareTo(B)
            Case Is <> 0 : Return True
            Case Else : Return False
        End Select
    End Operator

    ''' <summary>
    ''' Greater than operator A > B
    ''' </summary>
    ''' <param name="A">A number to be tested</param>
    ''' <param name="B">A number to be tested</param>
    ''' <returns>A boolean result as to A > B</returns>
    ''' <remarks>Uses the Basic compare using IsComparable interface</remarks>
    Public Shared Operator >(ByVal A As Number, ByVal B As Number) As Boolean
        Select Case A.CompareTo(B)
            Case Is > 0 : Return True
            Case Else : Return False
        End Select
    End Operator

    ''' <summary>
    ''' Less than operator A &lt; B
    ''' </summary>
    ''' <param name="A">A number to be tested</param>
    ''' <param name="B">A number to be tested</param>
    ''' <returns>A boolean result as to A &lt; B</returns>
    ''' <remarks>Uses the Basic compare using IsComparable interface</remarks>
    Public Shared Operator <(ByVal A As Number, ByVal B As Number) As Boolean
        Select Case A.CompareTo(B)
            Case Is < 0 : Return True
            Case Else : Return False
        End Select
    End Operator

    ''' <summary>
    ''' Greater or Equal Operator A >= b
    ''' </summary>
    ''' <param name="A">A number to be tested</param>
    ''' <param name="B">A number to be tested</param>
    ''' <returns>A boolean result as to A >= B</returns>
    ''' <remarks>Uses the Basic compare using IsComparable interface</remarks>
    Public Shared Operator >=(ByVal A As Number, ByVal B As Number) As Boolean
        Select Case A.CompareTo(B)
            Case Is >= 0 : Return True
            Case Else : Return False
        End Select
    End Operator

    ''' <summary>
    ''' Less or Equal to opertor A &lt;= B
    ''' </summary>
    ''' <param name="A">A number to be tested</param>
    ''' <param name="B">A number to be tested</param>
    ''' <returns>A boolean result as to A &lt;= B</returns>
    ''' <remarks>Uses the Basic compare using IsComparable interface</remarks>
    Public Shared Operator <=(ByVal A As Number, ByVal B As Number) As Boolean
        Select Case A.CompareTo(B)
            Case Is <= 0 : Return True
            Case Else : Return False
        End Select
    End Operator

#End Region

#Region "Arithmetic"



    ''' <summary>
    ''' Sums 2 Numbers together A + B
    ''' </summary>
    ''' <param name="A">A number to be added</param>
    ''' <param name="B">A number to be added</param>
    ''' <returns>A Number which is the combined sum</returns>
    ''' <remarks>Any preformatting is done before the final calculation Addition(A,B)</remarks>
    Public Shared Operator +(ByVal A As Number, ByVal B As Number) As Number
        ' Aligns scales by padding the mantissa with fewer decimal places, then adds at the
        ' shared scale. Example: 1.5 + 0.25 pads 15 to 150, and 150 + 25 = 175 at scale 2,
        ' which is 1.75.
        Select Case (A.mR - B.mR)
            Case Is < 0 : Dim N As New Number(BigInteger.Parse(A.mD.ToString & New String("0", -(A.mR - B.mR))), B.mR) : Return Addition(N, B)
            Case 0 : Return Addition(A, B)
            Case Is > 0 : Dim N As New Number(BigInteger.Parse(B.mD.ToString & New String("0", (A.mR - B.mR))), A.mR) : Return Addition(A, N)
            Case Else : Return New Number
        End Select
    End Operator

    ''' <summary>
    ''' The Internal final stage addition routine A + B
    ''' </summary>
    ''' <param name="A">A number to be added</param>
    ''' <param name="B">A number to be added</param>
    ''' <returns>A number that is A + B</returns>
    ''' <remarks></remarks>
    Private Shared Function Addition(ByVal A As Number, ByVal B As Number) As Number
        ' Both operands must already share a scale; the result takes A's.
        Return New Number((A.mD + B.mD), A.mR)
    End Function


    ''' <summary>
    ''' Gets the Product times of 2 Numbers A * B
    ''' </summary>
    ''' <param name="A">A number to get the multiply function for A * B</param>
    ''' <param name="B">A number to get the multiply function for A * B</param>
    ''' <returns>The result of A * B (A multiplied by B)</returns>
    ''' <remarks>Any preformatting is done before the final calculation Multiply(A,B)</remarks>
    Public Shared Operator *(ByVal A As Number, ByVal B As Number) As Number

        ' Padding a mantissa with k zeros while raising its scale by k leaves the value
        ' unchanged, so the product stays exact. Example: 1.5 * 0.25 pads 15 to 150, and 150 *
        ' 25 = 3750 at scale 4, which is 0.375.
        If A.mR > -1 OrElse B.mR > -1 Then

            Select Case (A.mR - B.mR)
                ' The padded text has no point, so it parses with scale 0, and the scale is
                ' then set to B's.
                Case Is < 0 : Dim N As Number : Dim strN As New Text.StringBuilder : strN.Append(A.mD.ToString.TrimStart("0"c)) : strN.Append("0"c, -(A.mR - B.mR)) : N = New Number(strN.ToString) : N.mR = B.mR : Return Multiply(N, B)
                Case 0 : Return Multiply(A, B)
                Case Else : Dim N As New Number((B.mD.ToString & New String("0", (A.mR - B.mR)))) : N.mR = A.mR : Return Multiply(A, N)
            End Select

        Else

            Return Multiply(A, B)

        End If
    End Operator

    ''' <summary>
    ''' The internal final stage of Multiplication A * B
    ''' </summary>
    ''' <param name="A">A number to be multiplied by B</param>
    ''' <param name="B">A number to be multiplied by A</param>
    ''' <returns>A as a member of B</returns>
    ''' <remarks></remarks>
    Private Shared Function Multiply(ByVal A As Number, ByVal B As Number) As Number
        ' The scale of a product is the sum of the operand scales.
        Return (New Number(A.mD * B.mD, A.mR + B.mR))
    End Function

    ''' <summary>
    ''' Raise a Number to the power of another Number A ^ B
    ''' </summary>
    ''' <param name="A">A number to be raised</param>
    ''' <param name="B">A number used as the index</param>
    ''' <returns>A number as the result of A ^ B</returns>
    ''' <remarks></remarks>
    Public Shared Operator ^(ByVal A As Number, ByVal B As Number) As Number
        ' Exp returns Nothing for a negative or fractional exponent, so A ^ B can be Nothing.
        Select Case (A.mR - B.mR)
            Case Is < 0 : Dim N As New Number(BigInteger.Parse(A.mD.ToString & New String("0", -(A.mR - B.mR))), B.mR) : Return Exp(N, B)
            Case 0 : Return Exp(A, B)
            Case Is > 0 : Dim N As New Number(BigInteger.Parse(B.mD.ToString & New String("0", (A.mR - B.mR))), A.mR) : Return Exp(A, N)
            Case Else : Return New Number
        End Select
    End Operator

    ''' <summary>
    ''' The Minus Function A - B
    ''' </summary>
    ''' <param name="A">A number to be subtracted from</param>
    ''' <param name="B">A number to be subtracted by</param>
    ''' <returns>A number that is A minus B</returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal A As Number, ByVal B As Number) As Number
        ' Same alignment as addition: 2 - 0.5 pads 2 to 20, giving 15 at scale 1, which is
        ' 1.5.
        Select Case (A.mR - B.mR)
            Case Is < 0 : Dim N As New Number(BigInteger.Parse(A.mD.ToString & New String("0", -(A.mR - B.mR))), B.mR) : Return Subtract(N, B)
            Case 0 : Return Subtract(A, B)
            Case Is > 0 : Dim N As New Number(BigInteger.Parse(B.mD.ToString & New String("0", (A.mR - B.mR))), A.mR) : Return Subtract(A, N)
            Case Else : Return New Number
        End Select
    End Operator

    ''' <summary>
    ''' The Subtraction (A - B) final stage
    ''' </summary>
    ''' <param name="A">A number to be subtracted from </param>
    ''' <param name="B">A number to subtract</param>
    ''' <returns>A number that is A - B</returns>
    ''' <remarks></remarks>
    Private Shared Function Subtract(ByVal A As Number, ByVal B As Number) As Number
        ' Both operands must already share a scale; the result takes A's.
        Return New Number((A.mD - B.mD), A.mR)
    End Function

#End Region
#End Region

#Region "TOSTRING AND PARSE"

    ''' <summary>
    ''' Overrides the ToString function for a neater String Representation
    ''' </summary>
    ''' <returns>The string representation of a parsed number</returns>
    ''' <remarks>Handles all Number preformatting</remarks>
    Public Overrides Function ToString() As String
        ' Places the point mR digits from the right, adding leading zeros when the mantissa is
        ' too short, then trims. Example: mD 5 with mR 3 becomes ".005" and then "0.005"; mD
        ' 1250 with mR 2 becomes "12.50" and then "12.5".
        Dim strN As New Text.StringBuilder(mD.ToString)
        Dim shift As Integer : Dim neg As Integer = strN.Length - mR : shift = If(neg < 0, -neg, neg)
        If strN(0) = "-" Then
            If mR >= 0 Then
                ' The length counts the minus sign, so this branch tests neg <= 0 and inserts
                ' shift + 1 zeros: -5 with mR 3 becomes "-.005", later "-0.005".
                If neg <= 0 Then strN.Insert(1, "0", shift + 1) : strN.Insert(1, ".") Else strN.Insert(neg, ".")
                While strN(1) = "0" : strN.Remove(1, 1) : End While
            End If
        Else
            If mR > 0 Then
                If neg < 0 Then strN.Insert(0, "0", shift) : strN.Insert(0, ".") Else strN.Insert(neg, ".")
                While strN(0) = "0" : strN.Remove(0, 1) : End While
            End If
        End If

        If strN(0) = "-" AndAlso strN(1) = "." Then strN.Insert(1, "0")
        If strN(0) = "." Then strN.Insert(0, "0")

        ' Only done when there is a fraction, so the zeros of a whole number such as 100 are
        ' kept.
        If mR > 0 Then
            While strN(strN.Length - 1) = "0" : strN.Remove(strN.Length - 1, 1) : End While
        End If

        ' A point left with no digits after it, as with "0." from 0.0, is removed.
        If strN(strN.Length - 1) = "." Then strN.Remove(strN.Length - 1, 1)

        Return strN.ToString

    End Function

    ''' <summary>
    ''' Uses a Try and Catch method to populate a Number if successful
    ''' </summary>
    ''' <param name="InputString">The string to be tried if a Number may succeed</param>
    ''' <param name="ReturnParsedNumber">A parsed Number (out ByRef)</param>
    ''' <returns>A boolean result (True for success, False for failure</returns>
    ''' <remarks></remarks>
    Public Shared Function TryParse(ByVal InputString As String, ByRef ReturnParsedNumber As Number) As Boolean
        ' Only NumberException is caught; any other exception from the constructor propagates.
        ' On failure the ByRef value is set to Nothing.
        Dim IsSuccessful As Boolean = False
        Try
            ReturnParsedNumber = New Number(InputString)
            IsSuccessful = True
        Catch ne As NumberException
            ReturnParsedNumber = Nothing
            IsSuccessful = False
        End Try
        Return IsSuccessful
    End Function

#End Region

End Class

''' <summary>
''' Just a simple exception handling class for numbers (similar to argumentException etc)
''' </summary>
''' <remarks></remarks>
Public Class NumberException
    Inherits System.Exception

    Public Sub New()
        MyBase.New("An exception has occurred in the Number Class")
    End Sub

End Class
