''' <summary>
''' Checks the math helpers against worked values: factorials and their logarithms, Fisher's exact
''' test, error-function approximations, minima and maxima, histogram statistics, a two-colour map
''' and the tic/toc timer.
''' </summary>
Public Class ZMathTests

    ''' <summary>
    ''' ZMathStartUp runs once before any test in this class, as Form1 does when it loads.
    ''' </summary>
    Shared Sub New()
        ZMathStartUp()
    End Sub

    <Fact>
    Public Sub FactorialsAndTheirLogs()
        Assert.Equal({1L, 1L, 120L, 2432902008176640000L}, {JieCheng(0), JieCheng(1), JieCheng(5), JieCheng(20)})
        ' 20! is the largest factorial a Long holds, so 21 throws. As a Double, 170! is finite and
        ' 171! overflows to infinity.
        Assert.Throws(Of OverflowException)(Function() JieCheng(21))
        Assert.Equal(120.0, JieChengDouble(5))
        Assert.False(Double.IsInfinity(JieChengDouble(170)))
        Assert.True(Double.IsPositiveInfinity(JieChengDouble(171)))
        Assert.Equal(Math.Log(6), LogFactorial(3), 10)
        ' LogFactorial(1002) is checked against a plain sum of logs to six places.
        Assert.Equal(Enumerable.Range(1, 1002).Sum(Function(i) Math.Log(i)), LogFactorial(1002), 6)
    End Sub

    <Fact>
    Public Sub FisherExactTestSumsTheTablesFromThisOneToTheMostExtreme()
        ' For 1,1,1,1 the result equals ln of C(2,1)·C(2,1)/C(4,2) = 4/6.
        Assert.Equal(Math.Log(16 / 24), FisherExactTestLog(1, 1, 1, 1), 10)
        ' For 3,1,1,3, this table's 16/70 is added to the more extreme 4,0,0,4 table's 1/70.
        Assert.Equal(17.0 / 70, FisherExactTest(3, 1, 1, 3), 10)
    End Sub

    <Fact>
    Public Sub ErrorFunctionAndItsInverse()
        Assert.Equal(0.5205, erfApprox(0.5), 3)
        ' The fast forms return exactly what the approximations return.
        Assert.Equal(erfApprox(0.5), erfFast(0.5))
        Assert.Equal(0.4769, erfinvApprox(0.5), 3)
        Assert.Equal(erfinvApprox(0.25), erfinvFast(0.25))
        Assert.Equal(0.476936, erfinv(0.5), 5)
        Assert.Equal(1.16309, erfinv(0.9), 2)
        ' erfinv is odd and gives 0 at 0.
        Assert.Equal({0.0F, -0.476936F}, {erfinv(0), CSng(Math.Round(erfinv(-0.5), 6))})
        ' These are the coefficients of the inverse error function's power series: 1, 1, 7/6,
        ' 127/90 and 4369/2520.
        Assert.Equal({1.0F, 1.0F, 7 / 6.0F, 127 / 90.0F}, {erfinv_c(0), erfinv_c(1), erfinv_c(2), erfinv_c(3)})
        Assert.Equal(4369 / 2520.0, erfinv_c(4), 5)
    End Sub

    <Fact>
    Public Sub MinimaMaximaAndSigns()
        Assert.Equal({1.0, 2.0, 2.0}, {Less(1, 2), Less(2, 2), More(1, 2)})
        ' SGN gives 0 for 0, and 200 random signs show only -1 and 1.
        Assert.Equal({-1, 0, 1}, {SGN(-3), SGN(0), SGN(0.5)})
        Dim signs = Enumerable.Range(1, 200).Select(Function(x) RandomSign()).Distinct().OrderBy(Function(x) x).ToArray()
        Assert.Equal({-1, 1}, signs)
        ' NaN is passed over. An empty Double array gives 1.0E+308, and an empty Integer array
        ' gives Integer.MinValue.
        Assert.Equal(-1.5, Smallest({3.0, Double.NaN, -1.5}))
        Assert.Equal(1.0E+308, Smallest(New Double() {}))
        Assert.Equal(-1, Smallest({3, -1, 2}))
        Assert.Equal(3.0, Biggest({3.0, -1.5}))
        Assert.Equal(Integer.MinValue, Biggest(New Integer() {}))
        Assert.Equal(3, Biggest({-3, 3, 2}))
        Assert.Equal(2.5F, Biggest({-1.0F, 2.5F}))
    End Sub

    <Fact>
    Public Sub HistogramMeanAndPopulationVarianceForEachPairOfTypes()
        Dim hd As Double() = {1, 3}, hi As Integer() = {1, 3}, bd As Double() = {10, 20}, bi As Integer() = {10, 20}
        ' With counts 1 and 3 at bins 10 and 20, the mean is (10 + 60) / 4 = 17.5 and the variance
        ' is (56.25 + 3·6.25) / 4 = 18.75. Zero counts give NaN.
        Assert.Equal({17.5, 17.5, 17.5, 17.5}, {HistogramAverage(hd, bd), HistogramAverage(hi, bi), HistogramAverage(hi, bd), HistogramAverage(hd, bi)})
        Assert.Equal({18.75, 18.75, 18.75, 18.75}, {HistogramVariance(hd, bd), HistogramVariance(hi, bi), HistogramVariance(hi, bd), HistogramVariance(hd, bi)})
        Assert.True(Double.IsNaN(HistogramAverage({0.0, 0.0}, bd)))
    End Sub

    <Fact>
    Public Sub ColorMapRunsFromTheLowColourToTheSchemeColour()
        ' A two-letter scheme runs from its first colour to its second, ignoring case. A
        ' one-letter scheme runs from black, and the halfway value gives 128.
        Assert.Equal(Drawing.Color.FromArgb(128, 0, 128), ColorMapTwo(0, 10, 5, "br"))
        Assert.Equal(Drawing.Color.FromArgb(0, 0, 255), ColorMapTwo(0, 10, 0, "BR"))
        Assert.Equal(Drawing.Color.FromArgb(255, 0, 0), ColorMapTwo(0, 10, 10, "R"))
        Assert.Equal(Drawing.Color.FromArgb(0, 128, 0), ColorMapTwo(0, 10, 5, "G"))
        Assert.Equal(Drawing.Color.FromArgb(0, 0, 255), ColorMapTwo(2, 4, 4, "B"))
        ' When the minimum equals the maximum, the low colour, black, comes back.
        Assert.Equal(Drawing.Color.FromArgb(0, 0, 0), ColorMapTwo(3, 3, 3, "R"))
    End Sub

    <Fact>
    Public Sub TocMeasuresFromTheLastTic()
        tic()
        Threading.Thread.Sleep(600)
        ' The first toc leaves the start in place, so toc_second still measures from the same tic.
        Assert.True(toc().TotalMilliseconds >= 590)
        Assert.True(toc_second() >= 1)
    End Sub
End Class
