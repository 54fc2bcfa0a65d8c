Imports System.IO
Imports BigDecimals
Imports BigDecimals.Math
Imports Xunit

Public Class BigDecimalTests

    Private Shared Function D(s As String) As BigDecimal
        Return New BigDecimal(s)
    End Function

    <Fact>
    Public Sub ParsesAndPrints()
        ' The constructor takes the first number found in surrounding text, so "abc -12.50 and 7"
        ' yields -12.5, and printing drops trailing fractional zeros.
        Assert.Equal("-12.5", D("abc -12.50 and 7").ToString)
        Assert.Equal("0.5", D("0.5").ToString)
        Assert.Equal("-0.005", D("-0.005").ToString)
        Assert.Equal("100", D("100").ToString)
        ' A trailing point with no digits after it parses as a whole number, so "3." prints as
        ' "3".
        Assert.Equal("3", D("3.").ToString)
        Dim parsed As BigDecimal = Nothing
        Assert.True(BigDecimal.TryParse("+42.1", parsed))
        Assert.Equal("42.1", parsed.ToString)
        ' TryParse returns False for text with no digits instead of throwing, while the
        ' constructor throws ArgumentNullException for Nothing and ArgumentException for a lone
        ' point.
        Assert.False(BigDecimal.TryParse("no number", parsed))
        Assert.Throws(Of ArgumentNullException)(Function() New BigDecimal(Nothing))
        Assert.Throws(Of ArgumentException)(Function() New BigDecimal("."))
    End Sub

    <Fact>
    Public Sub CreatesConstants()
        ' CreateNew yields a value that prints the same as Zero.
        Dim printed = {BigDecimal.CreateNew(), BigDecimal.Zero, BigDecimal.One, BigDecimal.Two, BigDecimal.Ten,
                       BigDecimal.MinusOne, BigDecimal.PointOne, BigDecimal.PointFive}.Select(Function(x) x.ToString)
        Assert.Equal({"0", "0", "1", "2", "10", "-1", "0.1", "0.5"}, printed)
    End Sub

    <Fact>
    Public Sub AddsAndSubtractsAcrossPlaces()
        ' Each sum and difference is checked in both operand orders, so that either side can be
        ' the one with more decimal places; the places are lined up before the digits are
        ' combined.
        Assert.Equal("1.75", (D("1.5") + D("0.25")).ToString)
        Assert.Equal("1.75", (D("0.25") + D("1.5")).ToString)
        Assert.Equal("-1.25", (D("0.25") - D("1.5")).ToString)
        Assert.Equal("1.25", (D("1.5") - D("0.25")).ToString)
    End Sub

    <Fact>
    Public Sub Multiplies()
        Assert.Equal("0.375", (D("1.5") * D("0.25")).ToString)
        Assert.Equal("-0.375", (D("-0.25") * D("1.5")).ToString)
    End Sub

    <Fact>
    Public Sub Divides()
        Assert.Equal("3.5", (D("7") / D("2")).ToString)
        Assert.Equal("-3.5", (D("-7") / D("2")).ToString)
        Assert.Equal("-0.25", (D("1") / D("-4")).ToString)
        Assert.Equal("1.5", (D("0.75") / D("0.5")).ToString)
        ' Dividing by zero throws DivideByZeroException rather than returning a value.
        Assert.Throws(Of DivideByZeroException)(Function() D("5") / BigDecimal.Zero)
    End Sub

    <Fact>
    Public Sub DivisionIsCutOffAtTheLimit()
        ' A quotient that never ends is cut off at 999 fractional digits and not rounded: 1/3
        ' gives "0." followed by 999 threes.
        Assert.Equal("0." & New String("3"c, 999), (D("1") / D("3")).ToString)
        Dim q = (D("1.5") / D("7")).ToString
        Assert.StartsWith("0.2142857142857", q)
        ' For 1.5/7, "0." plus 999 digits is 1001 characters, so the limit counts fractional
        ' digits even when the dividend has decimals of its own.
        Assert.Equal(1001, q.Length)
        Assert.StartsWith("-0.0333", (D("-0.1") / D("3")).ToString)
        ' A dividend with 20 decimal places divided by 8 ends after 23 places, because the exact
        ' quotient fits well inside the limit.
        Assert.Equal("0.00000000000000000000125", (D("0.00000000000000000001") / D("8")).ToString)
    End Sub

    <Fact>
    Public Sub ComparesAndSorts()
        Assert.True(D("1.5") > D("1.25"))
        Assert.True(D("1.25") < D("1.5"))
        Assert.True(D("-1") < D("0.5"))
        ' Equality compares values, not digit strings, so 1.50 equals 1.5.
        Assert.True(D("1.50") = D("1.5") AndAlso D("1.5") <= D("1.5") AndAlso D("2") >= D("1.99"))
        Assert.True(D("1") <> D("1.01"))
        Assert.Equal(0, D("2.0").CompareTo(BigDecimal.Two))
        Dim list As New List(Of BigDecimal) From {D("2"), D("-0.5"), D("1.25"), D("0.3")}
        ' Zero is passed to Sort as the comparer, so any instance can order other instances.
        list.Sort(BigDecimal.Zero)
        Assert.Equal({"-0.5", "0.3", "1.25", "2"}, list.Select(Function(x) x.ToString))
        ' Both the = operator and CompareTo throw ArgumentNullException when given Nothing instead
        ' of treating it as smaller.
        Assert.Throws(Of ArgumentNullException)(Function() D("1") = Nothing)
        Assert.Throws(Of ArgumentNullException)(Function() D("1").CompareTo(Nothing))
    End Sub

    <Fact>
    Public Sub ClonesAndSigns()
        Dim x = D("-2.5")
        ' Clone returns a separate object that holds the same value.
        Dim copy = DirectCast(x.Clone(), BigDecimal)
        Assert.NotSame(x, copy)
        Assert.Equal("-2.5", copy.ToString)
        Assert.Equal({-1, 0, 1}, {x.Sign, BigDecimal.Zero.Sign, D("0.1").Sign})
    End Sub

    <Fact>
    Public Sub Extensions()
        Assert.Equal("1.5", D("-1.5").Abs().ToString)
        Assert.True(D("-0.1").IsNegative)
        ' IsNegative can be called with Nothing and returns False rather than throwing.
        Assert.False(BigDecimal_Exts.IsNegative(Nothing))
        ' Aligning 1.5 to a value with more places does not change its printed form, because
        ' printing strips the added zeros.
        Assert.Equal("1.5", D("1.5").AlignTo(D("0.25")).ToString)
        Assert.Throws(Of ArgumentNullException)(Function() D("1.5").AlignTo(Nothing))
        Dim x = D("2.500")
        ' DeZero changes the instance in place and returns nothing to assign.
        x.DeZero()
        Assert.Equal("2.5", x.ToString)
        Assert.True(IsntNull(x))
        Assert.False(IsntNull(Nothing))
    End Sub

    <Fact>
    Public Sub ConsoleProgramPrintsTheDifference()
        Dim out As New StringWriter
        Dim saved = Console.Out
        ' Console output is captured in a StringWriter and restored in Finally, so a failing entry
        ' point cannot leave later tests writing into it.
        Console.SetOut(out)
        Try
            ' The console assembly's entry point is run by reflection with no arguments, and its
            ' whole printed output must be -4.9.
            GetType(ConsoleApplication1.BigDecimal).Assembly.EntryPoint.Invoke(Nothing, Nothing)
        Finally
            Console.SetOut(saved)
        End Try
        Assert.Equal("-4.9", out.ToString.Trim)
    End Sub

    <Fact>
    Public Sub ConsoleBigDecimalComputesAndPrints()
        ' The console project's BigDecimal exposes its constants as methods rather than shared
        ' fields.
        Dim one = ConsoleApplication1.BigDecimal.One()
        Dim pointOne = ConsoleApplication1.BigDecimal.PointOne()
        Dim hundredth = pointOne * pointOne
        Assert.Equal("0.01", hundredth.ToString)
        Assert.Equal("-0.9", (pointOne - one).ToString)
        Assert.Equal("-0.01", (ConsoleApplication1.BigDecimal.Zero() - hundredth).ToString)
        Assert.Equal("1.1", (one + pointOne).ToString)
        Assert.Equal("1.1", (pointOne + one).ToString)
        ' This type keeps trailing zeros when it prints a product, so 1 times 0.1 shows "0.10",
        ' even though 0.1 times 0.1 shows "0.01".
        Assert.Equal("0.10", (one * pointOne).ToString)
        Assert.Equal("-0.10", (pointOne * ConsoleApplication1.BigDecimal.MinusOne()).ToString)
    End Sub

End Class
