''' <summary>
''' Checks the general helpers: string slicing, the swap overloads, byte-array reversal, path
''' splitting on backslashes and dots, and readers that load one value per line.
''' </summary>
Public Class VBFunctionTests

    <Fact>
    Public Sub StringHelpers()
        Assert.Equal("aaa", VBstring("a"c, 3))
        Assert.Equal("", VBstring("a"c, 0))
        Assert.Equal("012", VBLeft("0123456", 3))
        Assert.Equal("01", VBLeft("01", 5))
        Assert.Equal("456", VBRight("0123456", 3))
        ' Returns the index of the first character that is neither a letter nor a digit, or -1
        ' when there is none.
        Assert.Equal({3, -1, -1}, {FindFirstNonCharDigit("ABC 123"), FindFirstNonCharDigit("ABC123"), FindFirstNonCharDigit("")})
    End Sub

    <Fact>
    Public Sub SwapExchangesEachType()
        Dim i1, i2 As Integer : i1 = 1 : i2 = 2 : swap(i1, i2)
        Dim l1, l2 As Long : l1 = 1 : l2 = 2 : swap(l1, l2)
        Dim f1, f2 As Single : f1 = 1 : f2 = 2 : swap(f1, f2)
        Dim d1, d2 As Double : d1 = 1 : d2 = 2 : swap(d1, d2)
        Dim s1, s2 As String : s1 = "1" : s2 = "2" : swap(s1, s2)
        Dim o1, o2 As Object : o1 = 1 : o2 = "2" : swap(o1, o2)
        Assert.Equal("21 21 21 21 21 21", String.Join(" ", i1 & i2, l1 & l2, f1 & f2, d1 & d2, s1 & s2, o1 & o2))
    End Sub

    <Fact>
    Public Sub ReverseByteArrayReturnsANewArray()
        Dim a As Byte() = {0, 1, 2}
        Assert.Equal(New Byte() {2, 1, 0}, ReverseByteArray(a))
        ' The input array is left unchanged, so the reversal comes back as a new array.
        Assert.Equal(New Byte() {0, 1, 2}, a)
        Assert.Empty(ReverseByteArray(New Byte() {}))
    End Sub

    <Fact>
    Public Sub PathHelpersSplitOnBackslashAndTheLastDot()
        Assert.Equal("txt", GetFileExtension("C:\test\AQQ.txt"))
        ' The extension is whatever follows the last dot, even across a backslash, and it is empty
        ' when there is no dot.
        Assert.Equal("st\AQQ", GetFileExtension("C:\te.st\AQQ"))
        Assert.Equal("", GetFileExtension("AQQ"))
        Assert.Equal("AQQ.txt", GetFileNameWithoutPath("C:\test\AQQ.txt"))
        Assert.Equal("AQQ.txt", GetFileNameWithoutPath("AQQ.txt"))
        Assert.Equal("AQQ", GetFileNameWithoutPathExt("C:\te.st\AQQ.txt"))
        Assert.Equal("AQQ", GetFileNameWithoutPathExt("C:\te.st\AQQ"))
        ' The folder comes back without its trailing backslash, or empty when the path has none.
        Assert.Equal("C:\test", GetFilePath("C:\test\AQQ.txt"))
        Assert.Equal("", GetFilePath("AQQ.txt"))
        Assert.Equal("C:\test\AQQ", GetFileNameWithPathWOExt("C:\test\AQQ.txt"))
        Assert.Equal("AQQ", GetFileNameWithPathWOExt("AQQ.txt"))
    End Sub

    <Fact>
    Public Sub LinesAreReadIntoArraysFromIndexOne()
        ' Values start at index 1 with slot 0 left at its default. An empty file still gives two
        ' slots, and a final line ending adds no line.
        Assert.Equal({Nothing, "a", "b", "c"}, ReadLinesToStringArray(WriteTemp("lines.txt", "a" & vbLf & "b" & vbLf & "c" & vbLf)))
        Assert.Equal({Nothing, Nothing}, ReadLinesToStringArray(WriteTemp("empty.txt", "")))
        ' 2.5 is read as 2. The Long reader holds 5000000000, which is beyond Integer's range.
        Assert.Equal({0, 1, 2, -3}, ReadLinesToIntegerArray(WriteTemp("int.txt", "1" & vbLf & "2.5" & vbLf & "-3")))
        Assert.Equal({0L, 5000000000L, 1L}, ReadLinesToLongArray(WriteTemp("long.txt", "5000000000" & vbLf & "1" & vbLf)))
        Assert.Equal({0.0F, 1.5F, -2.0F}, ReadLinesToSingleArray(WriteTemp("single.txt", "1.5" & vbLf & "-2" & vbLf)))
        Assert.Equal({0.0, 0.25, -2.0}, ReadLinesToDoubleArray(WriteTemp("double.txt", "0.25" & vbLf & "-2" & vbLf)))
    End Sub
End Class
