' Implements an arbitrary-precision decimal as a BigInteger mantissa scaled by a count of decimal
' places, so the value is Mantissa / 10^DecimalPlaces. Addition, subtraction, multiplication and
' comparison first bring both operands to the larger scale by appending zeros to the mantissa
' digits, then work on the raw mantissas. Text comes in through a regex-based TryParse and goes
' out through ToString. Division does long division into a digit string and parses that string
' back, stopping on an exact result or at a fixed step limit.
Option Explicit On
Option Strict On
Imports System
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

Imports System.Numerics
Imports BigDecimals.Math

Namespace BigDecimals
Partial Public Class BigDecimal
  Implements ICloneable, IComparable(Of BigDecimal), IComparer(Of BigDecimal)
  ''' <summary>
  ''' Holds every significant digit, so 12.34 is stored as Mantissa 1234 with DecimalPlaces 2.
  ''' </summary>
  Protected Friend Mantissa As BigInteger = New BigInteger
  Protected Friend DecimalPlaces As UInteger
  ''' <summary>
  ''' Step ceiling for Division: once its counter reaches 1000 the digit loop stops, so the fraction
  ''' never exceeds 1000 digits.
  ''' </summary>
  Private Shared Interal_Limit As New BigDecimal(1000, 0)

  ''' <summary>
  ''' Matches an optional sign, at least one integer digit, then an optional point with any number
  ''' of fraction digits. It is not anchored, so TryParse reads the first match found in the text.
  ''' </summary>
  Private Shared re As New Regex("(?<Sign>\+|\-)?(?<INTEGER>[0-9]+)(?<DP>\.(?<FLOAT>[0-9]*))?",
                             RegexOptions.Compiled)
  ''' <summary>
  ''' Makes zero: Mantissa 0 with no decimal places.
  ''' </summary>
  Public Sub New()
  End Sub
  Private Sub New(N As BigInteger, Optional DP As UInteger = 0)
    Mantissa = N
    DecimalPlaces = DP
  End Sub
  ''' <summary>
  ''' Nothing raises ArgumentNullException, and text with no number raises ArgumentException.
  ''' </summary>
  Public Sub New(s As String)
    If IsntNull(s) Then
      Dim S_To_Dec As BigDecimal = Nothing
      If Not BigDecimal.TryParse(s, S_To_Dec) Then
        Throw New ArgumentException
      End If
      Mantissa = S_To_Dec.Mantissa
      DecimalPlaces = S_To_Dec.DecimalPlaces
    Else
      Throw New ArgumentNullException
    End If
  End Sub

  Public ReadOnly Property Sign As Integer
    Get
      Return Mantissa.Sign
    End Get
  End Property

  Public Shared Function CreateNew() As BigDecimal
    Return New BigDecimal
  End Function
  Public Shared Function CreateNew(N As BigInteger, Optional DP As UInteger = 0) As BigDecimal
    Return New BigDecimal(N, DP)
  End Function

  Public Overrides Function ToString() As String
    Dim strBuilder As New StringBuilder(Mantissa.ToString)


    ' Counts the characters before the point; Integer minus UInteger is evaluated as Long, so a
    ' negative result such as 1 - 3 = -2 survives into CInt.
    Dim DP As Integer = CInt(strBuilder.Length - DecimalPlaces)
    Dim _DP As Integer = If(DP < 0, -DP, DP)

    If strBuilder(0) = "-" Then
      If DecimalPlaces >= 0 Then
        If DP <= 0 Then
          ' The sign takes up one character of the length, so one extra zero is needed: Mantissa
          ' -5 with 3 places gives DP -1, then "-005", then "-.005", and later "-0.005".
          strBuilder.Insert(1, "0", _DP + 1)
          strBuilder.Insert(1, ".")
        Else
          strBuilder.Insert(DP, ".")
        End If
      End If
    Else
      If DecimalPlaces > 0 Then

        If DP < 0 Then
          strBuilder.Insert(0, "0", _DP)
          strBuilder.Insert(0, ".")
        Else
          strBuilder.Insert(DP, ".")
        End If
        While strBuilder(0) = "0"
          strBuilder.Remove(0, 1)
        End While
      End If
    End If

    If strBuilder(0) = "-" AndAlso
    strBuilder(1) = "." Then
      strBuilder.Insert(1, "0")
    End If

    If strBuilder(0) = "." Then
      strBuilder.Insert(0, "0")
    End If


    ' Trailing zeros are trimmed only when there is a fractional part, so Mantissa 100 with 0
    ' places stays "100", while Mantissa 100 with 1 place goes from "10.0" to "10".
    If DecimalPlaces > 0 Then
      While strBuilder(strBuilder.Length - 1) = "0"
        strBuilder.Remove(strBuilder.Length - 1, 1)
      End While
    End If
    If strBuilder(strBuilder.Length - 1) = "." Then
      strBuilder.Remove(strBuilder.Length - 1, 1)
    End If
    Return strBuilder.ToString
  End Function


  ''' <summary>
  ''' Each constant returns a new instance on every access, so changing one's fields does not affect
  ''' later uses.
  ''' </summary>
  Public Shared ReadOnly Property Two As BigDecimal
    Get
      Return New BigDecimal(BigInteger.Parse("2"))
    End Get
  End Property

  Public Shared ReadOnly Property PointFive As BigDecimal
    Get
      Return New BigDecimal(5, 1)
    End Get
  End Property

  Public Shared ReadOnly Property Zero As BigDecimal
    Get
      Return New BigDecimal()
    End Get
  End Property
  Public Shared ReadOnly Property One As BigDecimal
    Get
      Return New BigDecimal(BigInteger.Parse("1"), 0)
    End Get
  End Property
  Public Shared ReadOnly Property Ten As BigDecimal
    Get
      Return New BigDecimal(10)
    End Get
  End Property
  Public Shared ReadOnly Property MinusOne As BigDecimal
    Get
      Return New BigDecimal(BigInteger.Parse("-1"))
    End Get
  End Property

  Public Shared ReadOnly Property PointOne As BigDecimal
    Get
      Return New BigDecimal(BigInteger.Parse("1"), 1)
    End Get
  End Property

  Public Function Clone() As Object Implements System.ICloneable.Clone
    Return BigDecimal.CloneObject(Me)
  End Function
  ''' <summary>
  ''' Calls Object.MemberwiseClone through reflection to make a shallow copy; Nothing comes back
  ''' unchanged.
  ''' </summary>
  Protected Friend Shared Function CloneObject(Of T)(obj As T) As T
    If obj Is Nothing Then
      Return obj
    End If
    Dim memberwiseCloneMethod As MethodInfo = GetType(Object).GetMethod("MemberwiseClone", BindingFlags.Instance Or BindingFlags.NonPublic)

    Return DirectCast(memberwiseCloneMethod.Invoke(obj, Nothing), T)
  End Function

  ''' <summary>
  ''' Compares by sign first, then scales up the operand with fewer places and compares mantissas,
  ''' so 1.5 (15, 1) against 1.25 (125, 2) becomes 150 against 125 and gives 1. Me is not used.
  ''' </summary>
  Public Function Compare(X As BigDecimal, Y As BigDecimal) As Integer Implements System.Collections.Generic.IComparer(Of BigDecimal).Compare
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Select Case X.Sign.CompareTo(Y.Sign)
        Case -1
          Return -1
        Case 1
          Return 1
        Case Else
          Select Case X.DecimalPlaces.CompareTo(Y.DecimalPlaces)
            Case 0
              Return X.Mantissa.CompareTo(Y.Mantissa)

            Case -1
              Return X.AlignTo(Y).Mantissa.CompareTo(Y.Mantissa)

            Case Else
              Return X.Mantissa.CompareTo(Y.AlignTo(X).Mantissa)

          End Select
      End Select
    Else
      Throw New System.ArgumentNullException()
    End If
  End Function

  Public Function CompareTo(other As BigDecimal) As Integer Implements System.IComparable(Of BigDecimal).CompareTo
    Return Me.Compare(Me, other)
  End Function

  ''' <summary>
  ''' The comparison operators throw ArgumentNullException on Nothing instead of returning a result.
  ''' </summary>
  Public Shared Operator =(X As BigDecimal, Y As BigDecimal) As Boolean
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Return X.CompareTo(Y) = 0
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator
  Public Shared Operator <>(X As BigDecimal, Y As BigDecimal) As Boolean
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Return Not X.CompareTo(Y) = 0
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator


  Public Shared Operator <(X As BigDecimal, Y As BigDecimal) As Boolean
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Return X.CompareTo(Y) < 0
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator
  Public Shared Operator <=(X As BigDecimal, Y As BigDecimal) As Boolean
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Return X.CompareTo(Y) <= 0
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator

  Public Shared Operator >(X As BigDecimal, Y As BigDecimal) As Boolean
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Return X.CompareTo(Y) > 0
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator
  Public Shared Operator >=(X As BigDecimal, Y As BigDecimal) As Boolean
    If (IsntNull(X) AndAlso IsntNull(Y)) Then
      Return X.CompareTo(Y) >= 0
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator

  ''' <summary>
  ''' The result keeps the larger scale: 1.5 + 0.25 aligns 15 to 150, then adds 25 to get 175 with 2
  ''' places. A Nothing operand raises NullReferenceException here.
  ''' </summary>
  Public Shared Operator +(X As BigDecimal, Y As BigDecimal) As BigDecimal
    If IsntNull(X) And IsntNull(Y) Then
      Select Case X.DecimalPlaces.CompareTo(Y.DecimalPlaces)
        Case 0
          Return OP_Add(X, Y)

        Case Is < 0
          Dim tmpX As New BigDecimal
          tmpX.Mantissa = BigInteger.Parse(X.Mantissa.ToString & New String("0"c, CInt(Y.DecimalPlaces - X.DecimalPlaces)))
          tmpX.DecimalPlaces = Y.DecimalPlaces
          Return OP_Add(tmpX, Y)
        Case Else

          Dim tmpY As New BigDecimal
          tmpY.Mantissa = BigInteger.Parse(Y.Mantissa.ToString & New String("0"c, CInt(X.DecimalPlaces - Y.DecimalPlaces)))
          tmpY.DecimalPlaces = X.DecimalPlaces
          Return OP_Add(X, tmpY)
      End Select

    Else
      Throw New System.NullReferenceException
    End If
  End Operator

  ''' <summary>
  ''' Assumes both operands already share DecimalPlaces and takes X's scale for the sum; OP_Sub has
  ''' the same precondition.
  ''' </summary>
  Protected Friend Shared Function OP_Add(X As BigDecimal, Y As BigDecimal) As BigDecimal
    Dim tmp = New BigDecimal
    tmp.DecimalPlaces = X.DecimalPlaces
    tmp.Mantissa = X.Mantissa + Y.Mantissa
    Return tmp
  End Function
  Public Shared Operator -(X As BigDecimal, Y As BigDecimal) As BigDecimal

    If IsntNull(X) And IsntNull(Y) Then

      Select Case X.DecimalPlaces.CompareTo(Y.DecimalPlaces)
        Case 0
          Return OP_Sub(X, Y)
        Case Is < 0
          Return OP_Sub(X.AlignTo(Y), Y)
        Case Else

          Return OP_Sub(X, Y.AlignTo(X))
      End Select
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator

  Protected Friend Shared Function OP_Sub(X As BigDecimal, Y As BigDecimal) As BigDecimal
    Dim tmp = New BigDecimal
    tmp.DecimalPlaces = X.DecimalPlaces
    tmp.Mantissa = X.Mantissa - Y.Mantissa
    Return tmp
  End Function
  ''' <summary>
  ''' Aligning first keeps the value right but doubles the scale: 1.5 * 0.25 becomes 150 * 25 = 3750
  ''' with 4 places, which is 0.375.
  ''' </summary>
  Public Shared Operator *(X As BigDecimal, Y As BigDecimal) As BigDecimal
    If IsntNull(X) And IsntNull(Y) Then
      Select Case X.DecimalPlaces.CompareTo(Y.DecimalPlaces)
        Case 0
          Return OP_Mul(X, Y)
        Case Is < 0
          Return OP_Mul(X.AlignTo(Y), Y)
        Case Else

          Return OP_Mul(X, Y.AlignTo(X))
      End Select
    Else
      Throw New System.ArgumentNullException
    End If
  End Operator

  Protected Friend Shared Function OP_Mul(X As BigDecimal, Y As BigDecimal) As BigDecimal
    If (IsntNull(X) And IsntNull(Y)) Then
      Dim tmp = New BigDecimal
      tmp.DecimalPlaces = (X.DecimalPlaces + Y.DecimalPlaces)
      tmp.Mantissa = X.Mantissa * Y.Mantissa
      Return tmp
    Else
      Throw New ArgumentNullException()
    End If
  End Function

  ''' <summary>
  ''' Joins the sign, integer and fraction digits into one integer string and uses the fraction
  ''' length as the scale, so "-3.140" becomes -3140 with 3 places. When nothing matches, Result is
  ''' left as it was passed in.
  ''' </summary>
  Public Shared Function TryParse(S As String, ByRef Result As BigDecimal) As Boolean
    Dim RegResult As MatchCollection = re.Matches(S)
    If RegResult.Count = 0 Then
      Return False
    Else
      Dim strBuilder As New StringBuilder
      Dim Signs = RegResult(0).Groups("Sign").Captures
      If Signs.Count = 1 Then
        strBuilder.Append(Signs(0).Value)
      End If
      Dim Ints = RegResult(0).Groups("INTEGER").Captures
      If Ints.Count = 1 Then
        strBuilder.Append(Ints(0).Value)
      End If
      Dim DPs = RegResult(0).Groups("FLOAT").Captures
      Dim DP As UInteger = 0
      If DPs.Count > 0 Then
        DP = CUInt(DPs(0).Value.Length)
        strBuilder.Append(DPs(0).Value)
      End If
      Result = CreateNew(BigInteger.Parse(strBuilder.ToString), DP)
      Return True
    End If
  End Function

  Public Shared Operator /(X As BigDecimal, Y As BigDecimal) As BigDecimal
    Return Division(X, Y)
  End Operator

  ''' <summary>
  ''' Gets the integer quotient by repeated subtraction and leaves the leftover in remain, so
  ''' DivRem(7, 2) gives 3 with remain 1. The work grows with the size of the quotient.
  ''' </summary>
  Private Shared Function DivRem(x As BigDecimal, y As BigDecimal, ByRef remain As BigDecimal) As BigDecimal
    Dim ret As New BigDecimal(BigInteger.Zero, 0)

    While ((x >= y) And (x >= BigDecimal.Zero))
      ret += BigDecimal.One
      x -= y
    End While

    If x < BigDecimal.Zero Then
      x += y
      ret -= BigDecimal.One
    End If
    remain = x
    Return ret
  End Function

  ''' <summary>
  ''' Runs long division on absolute values. A zero divisor throws, and a zero dividend, equal
  ''' operands and a divisor of one return early.
  ''' </summary>
  Private Shared Function Division(X As BigDecimal, y As BigDecimal) As BigDecimal
    If (y = BigDecimal.Zero) Then
      '0 を除数とする 除算は 無意味です。
      Throw New DivideByZeroException
    End If

    If (X = BigDecimal.Zero) Then
      Return BigDecimal.Zero
    End If

    If (X = y) Then
      Return BigDecimal.One
    End If

    If (y = BigDecimal.One) Then
      Return DirectCast(X.Clone(), BigDecimal)
    End If


    Dim isNegative As Boolean = False
    ' The result is negative exactly when one operand is, so the sign is written before any digit.
    If (X.IsNegative Xor y.IsNegative) Then
      isNegative = True
    End If

    Dim strBuilder As New StringBuilder(1024)

    Dim remain, cnt, bDec As BigDecimal
    remain = Zero
    cnt = Zero
    bDec = Zero

    If (isNegative) Then
      strBuilder.Append("-")
    End If

    X = X.Abs()
    y = y.Abs()

    bDec = DivRem(X, y, remain)
    strBuilder.AppendFormat("{0}.", bDec)

    Do
      ' While X is below y, each factor of ten adds one to cnt and uses up part of the 1000-step
      ' limit.
      While ((X < y) And (cnt < Interal_Limit))
        cnt += BigDecimal.One
        X = OP_Mul(X, Ten)
      End While
      ' Each long-division step turns the remainder times ten into one digit. For 1 / 4 the
      ' integer part is 0 with remain 1, then 10 gives 2 with remain 2, then 20 gives 5 with
      ' remain 0, so the text is "0.25".
      X = OP_Mul(remain, Ten)
      bDec = DivRem(X, y, remain)
      cnt += BigDecimal.One
      strBuilder.Append(bDec.ToString)
    Loop While Not ((remain = BigDecimal.Zero) Or (cnt >= Interal_Limit))
    ' Parsing the text sets the scale to the number of fraction digits written, so "0.25" gives
    ' Mantissa 25 with 2 places.
    Return New BigDecimal(strBuilder.ToString)
  End Function
End Class

Public Module NullChecks
  ''' <summary>
  ''' Uses Is Nothing, which avoids the overloaded = operator that throws on Nothing.
  ''' </summary>
  Public Function IsntNull(Source As Object) As Boolean
    Return Not (Source Is Nothing)
  End Function

  ' 判断 指定的 对象不为 Null


  '语法糖 可以简单书写 if IsntNull(s1) then....end if
End Module
End Namespace
