''' <summary>
''' Checks the ungapped aligners, the Smith-Waterman aligners and the word searches by the exact
''' strings and counts they return. Ungapped aligners slide the shorter sequence along the longer
''' one and pad it with spaces, and the aligns row marks each match with '|'. Where only matches and
''' mismatches occur, the probe and Smith-Waterman scores here equal two per match minus one per
''' mismatch (6, 3 and 7).
''' </summary>
Public Class AlignmentTests

    Private Shared Function Layout(ByVal a As AlignmentResultStru) As String
        Return String.Join(";", a.seq1, a.qual1, a.aligns, a.seq2, a.qual2, a.match, a.mismatch, a.gap, a.score, a.alignLength)
    End Function

    <Fact>
    Public Sub UngappedAlignmentFindsTheOffsetWithFewestMismatches()
        Dim a As AlignmentResultStru = FastPairwiseAlignment("GGATGT", "acg")
        ' Matching ignores case: at offset 2, a and g line up with A and G and c meets T, giving 2
        ' matches, 1 mismatch and a score of 2/3.
        Assert.Equal("GGATGT|  acg|  | |", String.Join("|", a.seq1, a.seq2, a.aligns))
        Assert.Equal({2, 1}, {a.match, a.mismatch})
        Assert.Equal(2 / 3, a.score, 6)
        a = FastPairwiseAlignment("ACG", "GGACGT")
        Assert.Equal("  ACG|GGACGT|  |||", String.Join("|", a.seq1, a.seq2, a.aligns))
        Assert.Equal(1.0, a.score)
    End Sub

    <Fact>
    Public Sub ProbeAlignmentCountsXAsAMatch()
        ' X in seq1 counts as a match and is marked '!'. With True, the layout strings stay unset
        ' but the counts are still made.
        Dim a As AlignmentResultStru = FastPairwiseAlignment2(Bytes("AXG"), Bytes("TACGA"))
        Assert.Equal(" AXG | |!| |TACGA|3|0|6", String.Join("|", a.seq1, a.aligns, a.seq2, a.match, a.mismatch, a.score))
        Assert.True(IsSeq1inSeq2(a))
        a = FastPairwiseAlignment2(Bytes("ACC"), Bytes("TACGA"), True)
        Assert.Null(a.seq1)
        Assert.Equal({2, 1, 3}, {a.match, a.mismatch, CInt(a.score)})
        Assert.False(IsSeq1inSeq2(New AlignmentResultStru With {.seq1 = "TACGA", .seq2 = " ACG "}))
    End Sub

    <Fact>
    Public Sub DirectMMcountStopsOncePastMmMax()
        ' Counting stops once it passes mmMax 1, so 2 of the 3 mismatches are returned. Otherwise
        ' only the length of the shorter string is compared.
        Assert.Equal(2, DirectMMcount("ACGT", "TTTT", 1))
        Assert.Equal(3, DirectMMcount("ACGT", "TTTTT", 9))
    End Sub

    <Fact>
    Public Sub FastqFastaAlignmentLaysEachBaseOutOnce()
        ' Qualities are laid out only under the aligned bases, and score 8 is 2 for each of the 4
        ' matches.
        Assert.Equal("TTACGTAA;  CDEF  ;  ||||  ;  ACGT  ;;4;0;0;8;4", Layout(FastPairwiseAlignment_FASTQ_FASTA("TTACGTAA", "ABCDEFGH", "ACGT")))
        Assert.Equal("  ACGT  ;  ABCD  ;  ||||  ;GGACGTCC;;4;0;0;8;4", Layout(FastPairwiseAlignment_FASTQ_FASTA("ACGT", "ABCD", "GGACGTCC")))
    End Sub

    <Fact>
    Public Sub FastqAlignmentCarriesBothQualitiesInStep()
        ' The end pairs T/G and A/C get no quality and count as neither matches nor mismatches.
        Assert.Equal("TTACGTAA;  CDEF  ;  ||||  ; GACGTC ;  bcde  ;4;0;0;8;4", Layout(FastPairwiseAlignment_FASTQ("TTACGTAA", "ABCDEFGH", "GACGTC", "abcdef")))
        Assert.Equal("  ACGTA   ;  ABCD    ;  ||||    ;GGACGTTCCC;  cdef    ;4;0;0;8;4", Layout(FastPairwiseAlignment_FASTQ("ACGTA", "ABCD.", "GGACGTTCCC", "abcdefghij")))
    End Sub

    <Fact>
    Public Sub SmithWatermanFastqTakesTheLocalAlignmentFromItsFirstPair()
        Assert.Equal("TTACGTACGG;  CDEFGHIJ;  |||..|||;  ACGA-CGG;  abcd efg;6;2;0;11;8", Layout(PairwiseAlignment_SW_FASTQ("TTACGTACGG", "ABCDEFGHIJ", "ACGACGG", "abcdefg")))
    End Sub

    <Fact>
    Public Sub SmithWatermanScoresAndLaysOutGaps()
        Assert.Equal(7.0, PairwiseAlignment_SW("ACGTA", "ACCTA").score)
        Assert.Null(PairwiseAlignment_SW("ACGTA", "ACCTA").seq1)
        Assert.Equal(7.0, PairwiseAlignment_SW2("ACGTA", "ACCTA").score)
        ' Both aligners place a two-base gap for a score of 10. SW2 puts it after a mismatch,
        ' marks it '__' when seq2 holds it and '~~' when seq1 does, and fills alignLength.
        Assert.Equal("ACGTTTACGT;;||||--||||;ACGT--ACGT;;8;0;2;10;0", Layout(PairwiseAlignment_SW("ACGTTTACGT", "ACGTACGT", False)))
        Assert.Equal("ACGTTTACGT;;||||.__|||;ACGTA--CGT;;7;1;2;10;10", Layout(PairwiseAlignment_SW2("ACGTTTACGT", "ACGTACGT", False)))
        Assert.Equal("ACGTA--CGT;;||||.~~|||;ACGTTTACGT;;7;1;2;10;10", Layout(PairwiseAlignment_SW2("ACGTACGT", "ACGTTTACGT", False)))
    End Sub

    <Fact>
    Public Sub WordSearchesCountWordsOfSeq2FoundInSeq1()
        ' Of ACGTAC's 3-letter words, CGT and GTA occur in CGTAAA. A query shorter than the word
        ' length finds nothing.
        Assert.True(PairwiseWordSearch("CGTAAA", "ACGTAC", 3))
        Assert.False(PairwiseWordSearch("CGTAAA", "ACGTAC", 3, 2, 2))
        Assert.False(PairwiseWordSearch("CGTAAA", "ACG", 4))
        Assert.True(PairwiseWordSearch2("CGTAAA", "ACGTAC", 3))
        Assert.False(PairwiseWordSearch2("CGTAAA", "ACGTAC", 3, 2, 2))
        Assert.True(PairwiseWordSearch2("ACG", "ACGACG", 3, 2, 3))
        Assert.False(PairwiseWordSearch2("ACGT", "AXGT", 4, 1))
        ' Only the X variant lets X in seq2 stand for any base.
        Assert.True(PairwiseWordSearch2X("ACGT", "AXGT", 4, 1))
        Assert.False(PairwiseWordSearch2X("ACGT", "AXGA", 4, 1))
    End Sub
End Class
