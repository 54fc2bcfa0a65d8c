Imports NumberDLL
Imports Xunit

Public Class NumberTests

    Private Shared Function N(s As String) As Number
        Return New Number(s)
    End Function

    <Fact>
    Public Sub ParsesAndPrints()
        ' Trailing fractional zeros are dropped, and a sign followed directly by a point is
        ' accepted, so "-.5" prints "-0.5".
        Assert.Equal("12.5", N("12.50").ToString)
        Assert.Equal("-0.5", N("-.5").ToString)
        ' In the two-integer constructor the first argument carries the digits and sign and the
        ' second the number of decimal places: (5, 3) gives 0.005.
        Assert.Equal("0.005", New Number(5, 3).ToString)
        Assert.Equal("-0.005", New Number(-5, 3).ToString)
        Assert.Equal("100", N("100").ToString)
        Assert.Equal("5", N("5.").ToString)
        Assert.Equal("0", N("0.0").ToString)
        ' A trailing line feed is tolerated by the parser.
        Assert.Equal("1.5", N("1.5" & vbLf).ToString)
        Dim parsed As Number = Nothing
        Assert.True(Number.TryParse("-3.25", parsed))
        Assert.Equal("-3.25", parsed.ToString)
        ' TryParse rejects a second point and sets the output to Nothing when it fails.
        Assert.False(Number.TryParse("1.2.3", parsed))
        Assert.Null(parsed)
        Assert.Throws(Of NumberException)(Function() N("abc"))
        ' Bad text before a line feed still throws NumberException, even though a valid number
        ' follows it.
        Assert.Throws(Of NumberException)(Function() N("a.b" & vbLf & "2.5"))
        Assert.Equal({"0", "1", "-1", "2"}, {Number.Zero, Number.One, Number.MinusOne, Number.Two}.Select(Function(x) x.ToString))
    End Sub

    <Fact>
    Public Sub AddsSubtractsAndMultiplies()
        Assert.Equal("1.75", (N("1.5") + N("0.25")).ToString)
        Assert.Equal("1.75", (N("0.25") + N("1.5")).ToString)
        Assert.Equal("1.5", (N("2") - N("0.5")).ToString)
        Assert.Equal("-1.25", (N("0.25") - N("1.5")).ToString)
        Assert.Equal("0.375", (N("1.5") * N("0.25")).ToString)
        Assert.Equal("-0.375", (N("-0.25") * N("1.5")).ToString)
    End Sub

    <Fact>
    Public Sub RaisesToPowers()
        Assert.Equal("2.25", (N("1.5") ^ N("2")).ToString)
        ' An exponent written with fractional zeros, such as 10.0, counts as whole.
        Assert.Equal("1024", (N("2") ^ N("10.0")).ToString)
        Assert.Equal("243", Number.Exp(N("3"), N("5")).ToString)
        Assert.Equal("1", Number.Exp(N("3"), Number.Zero).ToString)
        ' For negative or fractional exponents, Exp and ^ return Nothing instead of throwing.
        Assert.Null(Number.Exp(N("2"), N("-1")))
        Assert.Null(N("2") ^ N("0.5"))
#Disable Warning BC40000
        Assert.Equal("-27", Number.PowerOf(N("-3"), N("3")).ToString)
        Assert.Equal("1", Number.PowerOf(N("7"), Number.Zero).ToString)
#Enable Warning BC40000
        Assert.Equal("120", Number.Factorial(N("5")).ToString)
        ' Factorial of zero is 1, the usual base case.
        Assert.Equal("1", Number.Factorial(Number.Zero).ToString)
    End Sub

    <Fact>
    Public Sub HalvesAndDoubles()
        ' Halving an odd whole number adds one decimal place, so 37 gives 18.5, and 1.5 gives
        ' 0.75.
        Assert.Equal("18.5", Number.Halve(N("37")).ToString)
        Assert.Equal("0.75", Number.Halve(N("1.5")).ToString)
        Assert.Equal("-1.5", Number.Halve(N("-3")).ToString)
        Assert.Equal("150", Number.Twice(N("75")).ToString)
        ' Doubling drops a fraction that becomes zero, so 1.5 gives 3 and not 3.0.
        Assert.Equal("3", Number.Twice(N("1.5")).ToString)
        Assert.Equal("-150", Number.Twice(N("-75")).ToString)
    End Sub

    <Fact>
    Public Sub SplitsAndTestsParts()
        ' IPart truncates toward zero, so -3.7 gives -3, and FPart returns the fraction without
        ' its sign, so -3.7 gives 0.7.
        Assert.Equal("-3", Number.IPart(N("-3.7")).ToString)
        Assert.Equal("0.7", Number.FPart(N("-3.7")).ToString)
        Assert.Equal("0", Number.FPart(N("4")).ToString)
        ' IsWhole looks at the value, so 4.00 counts as whole, and IsEven is False for any
        ' non-whole number.
        Assert.True(Number.IsWhole(N("4.00")))
        Assert.False(Number.IsWhole(N("4.5")))
        Assert.True(Number.IsEven(N("-14")))
        Assert.False(Number.IsEven(N("2.5")))
        Assert.False(Number.IsEven(N("7")))
        ' DecimalPlaces counts the digits after the point and is available both as a shared method
        ' and on an instance.
        Assert.Equal(3, Number.DecimalPlaces(N("3.125")))
        Assert.Equal(0, Number.DecimalPlaces(N("3")))
        Assert.Equal(2, N("0.25").DecimalPlaces())
    End Sub

    <Fact>
    Public Sub TakesAbsAndSign()
        Assert.Equal("2.5", Number.Abs(N("-2.5")).ToString)
        Assert.Equal("2.5", N("-2.5").Abs().ToString)
        ' Sign returns a Number that prints -1, 0 or 1, and it throws NumberException, not
        ' ArgumentNullException, for Nothing.
        Assert.Equal({"-1", "0", "1"}, {Ext.Sign(N("-0.1")), Number.Sign(Number.Zero), Number.Sign(N("3"))}.Select(Function(x) x.ToString))
        Assert.Throws(Of NumberException)(Function() Number.Sign(Nothing))
    End Sub

    <Fact>
    Public Sub ComparesAndSorts()
        Assert.True(N("1.5") > N("1.25") AndAlso N("1.25") < N("1.5"))
        Assert.True(N("1.50") = N("1.5") AndAlso N("1.5") >= N("1.5") AndAlso N("-2") <= N("0.1"))
        Assert.True(N("1") <> N("1.01"))
        Assert.Equal(0, N("2.0").CompareTo(Number.Two))
        Dim list As New List(Of Number) From {N("2"), N("-0.5"), N("1.25"), N("0.3")}
        ' Zero is passed as the comparer to Sort, as in the other library's tests.
        list.Sort(Number.Zero)
        Assert.Equal({"-0.5", "0.3", "1.25", "2"}, list.Select(Function(x) x.ToString))
    End Sub

    <Fact>
    Public Sub ClonesBySerialization()
        Dim x = N("-12.50")
        Dim copy = DirectCast(x.Clone(), Number)
        Assert.NotSame(x, copy)
        Assert.Equal("-12.5", copy.ToString)
        ' The clone is a distinct object that prints in normalised form and compares equal to the
        ' original.
        Assert.Equal(0, copy.CompareTo(x))
    End Sub

End Class
