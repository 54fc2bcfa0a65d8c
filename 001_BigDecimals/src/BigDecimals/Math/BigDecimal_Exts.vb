Option Explicit On
Option Infer On

Imports System.Numerics

Namespace BigDecimals.Math

    Public Module BigDecimal_Exts
        ''' <summary>
        ''' Returns a <see cref="BigDecimal"/> with a sign of 0 or 1. Throws a <see cref="NullReferenceException"/> if the value is Nothing.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Abs(ByVal BDec As BigDecimal) As BigDecimal
            If NullChecks.IsntNull(BDec) Then
                If IsNegative(BDec) Then
                    ' Decimal places are carried over unchanged, so only the mantissa's sign
                    ' changes.
                    Return BigDecimal.CreateNew(BigInteger.Abs(BDec.Mantissa), BDec.DecimalPlaces)
                Else
                    ' Zero and positive values come back as the same instance, not a copy.
                    Return BDec
                End If
            Else
                Throw New NullReferenceException
            End If
        End Function
        ''' <summary>
        ''' Checks if the value of the <see cref="BigDecimal"/> is less than 0.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsNegative(ByVal BDec As BigDecimal) As Boolean
            If NullChecks.IsntNull(BDec) Then
                Return BDec.Mantissa.Sign = -1
            Else
                ' Nothing is reported as not negative rather than throwing.
                Return False
            End If
        End Function


    End Module
End Namespace
