''' <summary>
''' This module will include all frequently used mathematic functions
''' </summary>
''' <remarks></remarks>
Module ZMath
    ''' <summary>
    ''' = 1000000
    ''' </summary>
    ''' <remarks></remarks>
    Private erfinvPreCalculated(0 To 1000000) As Single

    ''' <summary>
    ''' = 1000000
    ''' </summary>
    ''' <remarks></remarks>
    Private erfPreCalculated(0 To 1000000) As Single

    Private LogFactorialPreCalculated(0 To 1000) As Double


    '''<summary>
    ''' Put all the functions which need pre-calculation here
    ''' </summary>
    Public Sub ZMathStartUp()
        ' ZMathStartUp must run before erfFast, erfinvFast, LogFactorial or the Fisher tests;
        ' until then every table entry is 0. Entry i holds the value at z = i / 1,000,000.
        Dim i As Integer
        For i = 0 To 999999
            erfPreCalculated(i) = erfApprox(i / 1000000)
            erfinvPreCalculated(i) = erfinvApprox(i / 1000000)
        Next

        LogFactorialPreCalculated(0) = 0
        For i = 1 To 1000
            ' This is a running sum of logs, so entry i is ln(i!): entry 3 = ln 1 + ln 2 + ln 3 =
            ' ln 6 ≈ 1.792.
            LogFactorialPreCalculated(i) = LogFactorialPreCalculated(i - 1) + Math.Log(i)
        Next
    End Sub


    '''<summary>
    ''' Return the smaller value of A and B
    ''' </summary>
    Public Function Less(ByRef a As Double, ByRef b As Double) As Double
        If a >= b Then Return b
        Return a
    End Function

    ''' <summary>
    ''' Return the bigger value of A and B
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function More(ByRef a As Double, ByRef b As Double) As Double
        If a >= b Then Return a
        Return b
    End Function

    ''' <summary>
    ''' if x>0: return 1
    ''' if x<0: return -1
    ''' if x=0: return 0
    ''' </summary>
    ''' <param name="x"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SGN(ByVal x As Single) As Integer
        If x > 0 Then Return 1
        If x < 0 Then Return -1
        Return 0
    End Function

    ''' <summary>
    ''' Generate a 1 or -1 randomly
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RandomSign() As Integer
        Dim a As Single
        ' Rnd lies in [0, 1), so a lies in [-0.5, 0.5). The one exact zero, from Rnd = 0.5, is
        ' pushed positive so the result is never 0.
        a = Rnd() - 0.5
        If a = 0 Then a = 0.1
        Return SGN(a)
    End Function


    ''' <summary>
    ''' Factorial n!
    ''' </summary>
    ''' <param name="n"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function JieCheng(ByVal n As Integer) As Long
        Dim i As Integer
        Dim k As Long
        k = 1
        If n < 1 Then Return 1
        If n = 1 Then Return 1
        ' Long holds up to 20! ≈ 2.43e18, so n = 21 overflows. Any n below 1 returns 1.
        For i = 2 To n
            k = k * i
        Next i
        Return k
    End Function

    Public Function JieChengDouble(ByVal n As Integer) As Double
        Dim i As Integer
        Dim k As Double
        k = 1
        If n < 1 Then Return 1
        If n = 1 Then Return 1
        ' Double reaches 170! ≈ 7.26e306, and from 171! the product is Infinity. For large n only
        ' about 15 to 16 significant digits are kept.
        For i = 2 To n
            k = k * i
        Next i
        Return k
    End Function


    Public Function LogFactorial(n As Int32) As Double
        ' n must be non-negative. Values up to 1000 come straight from the table.
        If n <= 1000 Then
            Return LogFactorialPreCalculated(n)
        End If

        Dim LogFct_Result As Double = 0
        Dim i As Integer
        If n <= 1 Then Return 0
        ' Above 1000, only ln(1001) to ln(n) are added to the stored ln(1000!), e.g. n = 1002 adds
        ' ln 1002 + ln 1001. The cost grows with n − 1000.
        For i = n To 1001 Step -1
            LogFct_Result += Math.Log(i)
        Next i
        LogFct_Result += LogFactorialPreCalculated(1000)
        Return LogFct_Result
    End Function


    ''' <summary>
    ''' Return the smallest element of an array
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Smallest(ByVal a() As Double) As Double
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim minA As Double
        ' An empty array returns this start value. NaN elements never pass the comparison and are
        ' ignored.
        minA = 1.0E+308
        For i = 0 To n
            If a(i) < minA Then minA = a(i)
        Next i
        Return minA
    End Function

    ''' <summary>
    ''' Return the smallest element of an array
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Smallest(ByVal a() As Integer) As Integer
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim minA As Integer
        ' An empty array returns Integer.MaxValue.
        minA = Integer.MaxValue
        For i = 0 To n
            If a(i) < minA Then minA = a(i)
        Next i
        Return minA
    End Function

    ''' <summary>
    ''' Return the biggest element of an array
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Biggest(ByVal a() As Double) As Double
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim maxA As Double
        maxA = -1.0E+308
        For i = 0 To n
            If a(i) > maxA Then maxA = a(i)
        Next i
        Return maxA
    End Function

    ''' <summary>
    ''' Return the biggest element of an array
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Biggest(ByVal a() As Integer) As Integer
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim maxA As Integer
        maxA = Integer.MinValue
        For i = 0 To n
            If a(i) > maxA Then maxA = a(i)
        Next i
        Return maxA
    End Function

    ''' <summary>
    ''' Return the biggest element of an array
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Biggest(ByVal a() As Single) As Single
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim maxA As Single
        maxA = Single.MinValue
        For i = 0 To n
            If a(i) > maxA Then maxA = a(i)
        Next i
        Return maxA
    End Function

    ''' <summary>
    ''' Calculate approximate inverse error function of a series experiment y series.
    ''' </summary>
    ''' <param name="z"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function erfinv(ByVal z As Single) As Single
        Dim e As Single
        e = 0
        Dim k As Integer
        k = 0
        Dim td As Single
        td = Math.Sqrt(Math.PI) / 2 * z
        Dim temp As Single
        ' This is the Maclaurin series of erfinv, the sum of c(k)/(2k+1)·(√π/2·z)^(2k+1). This
        ' line is the k = 0 term.
        temp = erfinv_c(k) / (2 * k + 1) * td ^ (2 * k + 1)
        e = temp
        Dim terms As Integer
        ' The series converges more slowly as z nears 1, so more terms are summed there.
        If z <= 0.6 Then terms = 10
        If z > 0.6 Then terms = 20
        For k = 1 To terms
            e = e + erfinv_c(k) / (2 * k + 1) * td ^ (2 * k + 1)
        Next
        Return e
    End Function

    ''' <summary>
    ''' Calculate the terms c(k) series of the Tailer expansion of the inverse error function
    ''' </summary>
    ''' <param name="k">Order k for the terms c(k)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function erfinv_c(ByVal k As Integer) As Single
        ' Orders 0 to 3 are returned directly to cut the recursion short; k = 3 is 127/90.
        If k = 3 Then Return 1.411111111
        If k = 2 Then Return 1.166666667
        If k = 1 Then Return 1
        If k = 0 Then Return 1
        Dim t As Single
        t = 0
        Dim m As Integer
        For m = 0 To k - 1
            ' The recurrence is c(k) = sum over m of c(m)c(k-1-m)/((m+1)(2m+1)). For k = 2 it
            ' gives 1 + 1/6 = 7/6, matching the stored 1.166666667. Nothing is cached, so the
            ' number of calls grows exponentially with k.
            t = t + erfinv_c(m) * erfinv_c(k - 1 - m) / ((m + 1) * (2 * m + 1))
        Next
        Return t
    End Function

    ''' <summary>
    ''' To calculate the less-acurrate approximation of function erfinv
    ''' </summary>
    ''' <param name="z"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function erfinvApprox(ByVal z As Single) As Single
        Dim a As Single
        a = 0.147
        Dim b As Single
        ' b = ln(1 − z²) needs |z| < 1. Example z = 0.5: b ≈ -0.2877 and the result ≈ 0.4770,
        ' against the exact 0.4769.
        b = Math.Log(1 - z * z)
        Return Math.Sqrt(-2 / Math.PI / a - b / 2 + Math.Sqrt((2 / Math.PI / a + b / 2) ^ 2 - 1 / a * b))
    End Function

    ''' <summary>
    ''' To calculate the less-acurrate approximation of function erfinv
    ''' </summary>
    ''' <param name="z"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function erfinvFast(ByVal z As Single) As Single
        Dim p As Integer
        ' z must lie in [0, 1). The index is floor(z·1,000,000), so the result is the table value
        ' at the grid point at or below z, in steps of 1e-6.
        p = Int(z * 1000000)
        Return erfinvPreCalculated(p)
    End Function


    ''' <summary>
    ''' To calculate the less-acurrate approximation of function erf
    ''' </summary>
    ''' <param name="z"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function erfApprox(ByVal z As Single) As Single
        Dim a As Single
        a = 0.147
        ' Example z = 0.5: the exponent ≈ -0.3159 and the result ≈ 0.5205, close to erf(0.5).
        Return Math.Sqrt(1 - Math.Exp(-z * z * (4 / Math.PI + a * z * z) / (1 + a * z * z)))
    End Function

    ''' <summary>
    ''' To calculate the less-acurrate approximation of function erf
    ''' </summary>
    ''' <param name="z"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function erfFast(ByVal z As Single) As Single
        Dim p As Integer
        ' This uses the same indexing as erfinvFast, so z must lie in [0, 1).
        p = Int(z * 1000000)
        Return erfPreCalculated(p)
    End Function

    ''' <summary>
    ''' Find the average of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramAverage(ByVal hist() As Double, ByVal BinValue() As Double) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim w As Double
        w = 0
        Dim v As Double
        v = 0
        ' This is a weighted mean: the sum of hist(i)·BinValue(i) over the total count. BinValue
        ' must cover the same indices as hist. Example: hist = (1, 3) and BinValue = (10, 20) give
        ' 70 / 4 = 17.5. A zero total gives NaN or Infinity, not an exception.
        For i = an To n
            w = w + hist(i) * BinValue(i)
        Next i
        v = hist.Sum
        Return w / v
    End Function

    ''' <summary>
    ''' Find the average of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramAverage(ByVal hist() As Integer, ByVal BinValue() As Integer) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim w As Double
        w = 0
        Dim v As Double
        v = 0
        For i = an To n
            w = w + hist(i) * BinValue(i)
        Next i
        ' For Integer counts, the LINQ Sum adds in Integer and throws OverflowException if the
        ' total passes Integer.MaxValue.
        v = hist.Sum
        Return w / v
    End Function

    ''' <summary>
    ''' Find the average of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramAverage(ByVal hist() As Integer, ByVal BinValue() As Double) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim w As Double
        w = 0
        Dim v As Double
        v = 0
        For i = an To n
            w = w + hist(i) * BinValue(i)
        Next i
        v = hist.Sum
        Return w / v
    End Function

    ''' <summary>
    ''' Find the average of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramAverage(ByVal hist() As Double, ByVal BinValue() As Integer) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim w As Double
        w = 0
        Dim v As Double
        v = 0
        For i = an To n
            w = w + hist(i) * BinValue(i)
        Next i
        v = hist.Sum
        Return w / v
    End Function


    ''' <summary>
    ''' Find the variance of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramVariance(ByVal hist() As Double, ByVal BinValue() As Double) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim m As Double
        m = hist.Sum
        Dim avg As Double
        avg = HistogramAverage(hist, BinValue)
        Dim w As Double
        w = 0
        For i = an To n
            ' This is the population variance: squared distances from the mean, weighted by count
            ' and divided by the total count, not the total minus 1. With hist = (1, 3), BinValue
            ' = (10, 20) and mean 17.5: (56.25 + 3·6.25) / 4 = 18.75.
            w = w + (BinValue(i) - avg) ^ 2 * hist(i)
        Next i
        Return w / m
    End Function

    ''' <summary>
    ''' Find the variance of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramVariance(ByVal hist() As Integer, ByVal BinValue() As Integer) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim m As Double
        m = hist.Sum
        Dim avg As Double
        avg = HistogramAverage(hist, BinValue)
        Dim w As Double
        w = 0
        For i = an To n
            w = w + (BinValue(i) - avg) ^ 2 * hist(i)
        Next i
        Return w / m
    End Function

    ''' <summary>
    ''' Find the variance of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramVariance(ByVal hist() As Integer, ByVal BinValue() As Double) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim m As Double
        m = hist.Sum
        Dim avg As Double
        avg = HistogramAverage(hist, BinValue)
        Dim w As Double
        w = 0
        For i = an To n
            w = w + (BinValue(i) - avg) ^ 2 * hist(i)
        Next i
        Return w / m
    End Function

    ''' <summary>
    ''' Find the variance of a histogram A
    ''' </summary>
    ''' <param name="hist"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function HistogramVariance(ByVal hist() As Double, ByVal BinValue() As Integer) As Double
        Dim n As Integer, an As Integer
        n = hist.GetUpperBound(0)
        an = hist.GetLowerBound(0)
        Dim i As Integer
        Dim m As Double
        m = hist.Sum
        Dim avg As Double
        avg = HistogramAverage(hist, BinValue)
        Dim w As Double
        w = 0
        For i = an To n
            w = w + (BinValue(i) - avg) ^ 2 * hist(i)
        Next i
        Return w / m
    End Function

    ''' <summary>
    ''' Start time of the clock, set by TIC; TOC measures the time elapsed since then
    ''' </summary>
    ''' <remarks></remarks>
    Public TicStartTime As System.DateTime
    Public TocCurrentTime As System.DateTime


    ''' <summary>
    ''' One clock is shared by the whole program, so a second tic restarts it for every caller.
    ''' DateTime.Now is wall-clock time, and clock adjustments during the interval change the
    ''' result.
    ''' </summary>
    Public Sub tic()
        TicStartTime = System.DateTime.Now

    End Sub
    Public Function toc() As TimeSpan
        TocCurrentTime = System.DateTime.Now
        Return TocCurrentTime.Subtract(TicStartTime)
    End Function

    Public Function toc_second() As Integer
        TocCurrentTime = System.DateTime.Now
        ' TotalSeconds is converted to Integer by rounding to the nearest even number, not by
        ' truncation: 2.7 s gives 3 and 2.5 s gives 2.
        Return TocCurrentTime.Subtract(TicStartTime).TotalSeconds
    End Function

    ''' <summary>
    ''' FishersExactTest Log will be more data storage freindly than the long form
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="c"></param>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FisherExactTestLog(ByVal a As Integer, ByVal b As Integer, ByVal c As Integer, ByVal d As Integer) As Double

        Dim p As Double
        p = 0
        ' This is the log of the probability of exactly this 2×2 table with its margins fixed:
        ' (a+b)!(c+d)!(a+c)!(b+d)! / (a!b!c!d!N!), where N = a+b+c+d. For a = b = c = d = 1 it is
        ' ln(16/24) ≈ -0.405. All counts must be non-negative.
        p = LogFactorial(a + b) + LogFactorial(c + d) + LogFactorial(a + c) + LogFactorial(b + d) - LogFactorial(a) - LogFactorial(b) - LogFactorial(c) - LogFactorial(d) - LogFactorial(a + b + c + d)

        Return p

    End Function

    ''' <summary>
    ''' Calculate Fisher's exact test of over-represenation as a Hypergoeometric Test
    ''' In comparison to the long form where the values being a,b,c,d are high the actual value will be a decimal between (0,1] and decrease in the 100's of zeros
    ''' </summary>
    ''' <param name="a"></param>
    ''' <param name="b"></param>
    ''' <param name="c"></param>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FisherExactTest(ByVal a As Integer, ByVal b As Integer, ByVal c As Integer, ByVal d As Integer) As Double
        ' The one-tailed p-value sums this table and every table with the same margins and a larger
        ' a. Math.Exp underflows to 0 below about e^-745, so for large tables only the log form
        ' keeps the value of a single table.
        Dim p As Double = 0
        Dim k As Integer
        For k = 0 To Math.Min(b, c)
            p = p + Math.Exp(FisherExactTestLog(a + k, b - k, c - k, d + k))
        Next
        Return p
    End Function

    ''' <summary>
    ''' This function will map a value into a color in the [R,G,B] gradient scales
    ''' The largest end is pure R,G,B and the other end of the gradient is fixed as White
    ''' </summary>
    Public Function ColorMapTwo(ByVal min As Double, ByVal max As Double, ByVal value As Double, ByVal ColorScheme As String) As Drawing.Color

        Dim R0 As Integer, G0 As Integer, B0 As Integer, R1 As Integer, G1 As Integer, B1 As Integer
        Dim SlopeR As Single, SlopeG As Single, SlopeB As Single
        Dim R As Integer, G As Integer, B As Integer

        ' Scheme names are compared in upper case, so "br" matches "BR".
        Select Case ColorScheme.ToUpper
            Case "R"
                R0 = 0 : G0 = 0 : B0 = 0
                R1 = 255 : G1 = 0 : B1 = 0
            Case "G"
                R0 = 0 : G0 = 0 : B0 = 0
                R1 = 0 : G1 = 255 : B1 = 0
            Case "B"
                R0 = 0 : G0 = 0 : B0 = 0
                R1 = 0 : G1 = 0 : B1 = 255
            Case "BR"
                R0 = 0 : G0 = 0 : B0 = 255
                R1 = 255 : G1 = 0 : B1 = 0
            Case Else

        End Select

        SlopeR = (R1 - R0) / (max - min)
        SlopeG = (G1 - G0) / (max - min)
        SlopeB = (B1 - B0) / (max - min)

        ' Returning here keeps value = min working even when max = min, where the slopes are not
        ' finite.
        If value = min Then Return Drawing.Color.FromArgb(R0, G0, B0)

        ' value must lie in [min, max]; outside it a component leaves 0 to 255 and FromArgb
        ' throws. Example: "BR" with min 0, max 10 and value 5 has slopes of ±25.5, so R =
        ' CInt(127.5) = 128 and B = CInt(127.5) = 128, giving (128, 0, 128).
        R = CInt(R0 + SlopeR * (value - min))
        G = CInt(G0 + SlopeG * (value - min))
        B = CInt(B0 + SlopeB * (value - min))
        Return Drawing.Color.FromArgb(R, G, B)

    End Function

End Module
