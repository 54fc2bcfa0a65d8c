' Extension helpers that rescale a BigDecimal: AlignTo pads the mantissa to a target scale, and
' DeZero rebuilds a value from its text without trailing zeros.
Option Explicit On
Option Strict On
Option Infer Off

Imports BigDecimals
Namespace BigDecimals
Public Module Op_Exts
<System.Runtime.CompilerServices.Extension()>
  Public Function AlignTo(BDec As BigDecimal, ToBDec As BigDecimal) As BigDecimal
    '为了对齐 扩展任意 差数字
    If IsntNull(BDec) AndAlso
    IsntNull(ToBDec) Then
      Dim tmp As New BigDecimal
      ' The target must have at least as many places; 1.5 (15, 1) aligned to 3 places becomes "15"
      ' plus "00", that is 1500.
      tmp.Mantissa = Numerics.BigInteger.Parse(BDec.Mantissa.ToString & New String("0"c, CInt(ToBDec.DecimalPlaces - BDec.DecimalPlaces)))
      tmp.DecimalPlaces = ToBDec.DecimalPlaces
      Return tmp
    Else
      Throw New System.ArgumentNullException
    End If
  End Function
'' 技巧 将 小数的 点 上移 到 第一个 非零 数字后面以 消除 不需要的 0 比如 0.20000 变为 0.2
<System.Runtime.CompilerServices.Extension()>
  Public Sub DeZero(ByRef bdec As BigDecimal)
    If (bdec <> BigDecimal.Zero) Then
      Dim bdecStr As String = bdec.ToString
      Dim bdecTrim As String = bdecStr.TrimEnd(New Char() {"0"c})
      Dim cnt As Integer = bdecStr.Length - bdecTrim.Length

      ' Only text that has a point is reparsed, so an integer such as "100" is left unchanged.
      If cnt > 0 AndAlso bdecStr.Contains(".") Then
        bdec = New BigDecimal(bdecTrim)


      End If
    End If
  End Sub


End Module
End Namespace
