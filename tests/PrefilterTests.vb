''' <summary>
''' Runs single FASTQ records through PrefilterOneRead and checks the name, sequence and quality it
''' returns. Modes 1 to 4 trim the adapter, a trailing A run, a leading T run, or nothing. In every
''' case here, the quality string is cut to the same span as the sequence. A rejected read comes
''' back with an empty name and sequence.
''' </summary>
Public Class PrefilterTests

    ' Runs one FASTQ record through PrefilterOneRead with offset 33 and minimum quality 20.
    Private Shared Function Filter(ByVal seq As String, ByVal qual As String, ByVal mode As Integer, Optional ByVal minLen As Integer = 1,
                                   Optional ByVal maxLen As Integer = 0, Optional ByVal adapter As String = "", Optional ByVal qc As Boolean = False) As FASTAstru
        Dim fn As String = WriteTemp("prefilter.fastq", "@read" & vbLf & seq & vbLf & "+" & vbLf & qual & vbLf)
        Using sr As New StreamReader(fn)
            Return PrefilterOneRead(sr, minLen, maxLen, maxLen > 0, mode, System.Text.Encoding.ASCII.GetBytes(adapter), 33, 33 + 20, qc)
        End Using
    End Function

    <Theory>
    <InlineData(1, "ACGTAGAT", "ACGT", "AGATCG")>
    <InlineData(2, "ACGTAAA", "ACGT", "")>
    <InlineData(3, "TTTACG", "ACG", "")>
    <InlineData(4, "TTTACGAAA", "TTTACGAAA", "")>
    Public Sub EachModeTrimsItsEndAndTheQualityAlongWithIt(ByVal mode As Integer, ByVal seq As String, ByVal kept As String, ByVal adapter As String)
        Dim qual As String = "ABCDEFGHI".Substring(0, seq.Length)
        Dim r As FASTAstru = Filter(seq, qual, mode, adapter:=adapter)
        Assert.Equal("read", r.FASTAname)
        Assert.Equal(kept, r.FASTAseq)
        ' The kept quality starts where kept sits in seq: in mode 3, index 3 gives DEF.
        Assert.Equal(qual.Substring(seq.IndexOf(kept), kept.Length), r.FASTQquality)
    End Sub

    <Fact>
    Public Sub QualityControlCutsBeforeTheFirstLowBaseAndUpperCases()
        ' With offset 33 and minimum 20 the cut-off is 53. '4' (52) is below it, so the read is
        ' cut before index 4 and then upper-cased.
        Dim r As FASTAstru = Filter("acgtACGT", "IIII4III", 4, qc:=True)
        Assert.Equal("ACGT", r.FASTAseq)
        Assert.Equal("IIII", r.FASTQquality)
        Assert.Equal("acgtACGT", Filter("acgtACGT", "IIII4III", 4).FASTAseq)
        ' Cutting leaves 4 bases, fewer than minLen 5, so the read is rejected.
        Assert.Equal("", Filter("ACGTACGT", "IIII4III", 4, minLen:=5, qc:=True).FASTAseq)
        ' '5' is exactly 53, so a base at the cut-off itself passes.
        Assert.Equal("ACGTACGT", Filter("ACGTACGT", "IIIIIII5", 4, qc:=True).FASTAseq)
    End Sub

    <Fact>
    Public Sub AReadShorterThanMinLenAfterTrimmingIsRejected()
        Dim r As FASTAstru = Filter("ACGAAAA", "IIIIIII", 2, minLen:=4)
        Assert.Equal("", r.FASTAname)
        Assert.Equal("", r.FASTAseq)
        ' An all-A read trims to nothing and is rejected even at minLen 1.
        Assert.Equal("", Filter("AAAA", "IIII", 2).FASTAseq)
    End Sub

    <Fact>
    Public Sub MaxLenCutsTheThreePrimeEndOnlyWhenToggled()
        Dim r As FASTAstru = Filter("ACGTACGT", "ABCDEFGH", 4, maxLen:=5)
        Assert.Equal("ACGTA", r.FASTAseq)
        Assert.Equal("ABCDE", r.FASTQquality)
        ' maxLen 0 turns the toggle off, since the helper passes maxLen > 0.
        Assert.Equal("ACGTACGT", Filter("ACGTACGT", "ABCDEFGH", 4, maxLen:=0).FASTAseq)
    End Sub
End Class
