''' <summary>
''' Checks the sequence helpers on short inputs: cleaning, RNA/DNA conversion, reverse complements,
''' the base codes T=0, C=1, A=2, G=3 and the base-four numbers built from them, codon translation
''' and usage, and RSCU. BioinfoStartUp runs before the codon round trip.
''' </summary>
Public Class SequenceTests

    <Fact>
    Public Sub SequencesAreCleanedAndConverted()
        ' N, '-', spaces and other characters are dropped and the rest is upper-cased.
        ' MakeItRAW_letter keeps only letters, in their own case.
        Assert.Equal("ACGTU", MakeItRAW_DNA("acg-tuN x"))
        Assert.Equal("AcG", MakeItRAW_letter("A1c-G "))
        Assert.Equal("", MakeItRAW_letter("12-"))
        Assert.Equal("AC", MakeItRAW_KeepOnly("aAcC", "AC"))
        Assert.Equal("ACGU", DNA2RNA("acgt"))
        Assert.Equal("ACGT", RNA2DNA("acgu"))
    End Sub

    <Fact>
    Public Sub ReverseComplimentMirrorsAndPairsTheBases()
        Assert.Equal("NCGTT", ReverseCompliment("AACGN"))
        ' Lower-case input is upper-cased, and U pairs with A.
        Assert.Equal("ACGTT", ReverseCompliment("aacgu"))
        Assert.Equal(Bytes("ACGTT"), ReverseCompliment(Bytes("AACGU")))
        ' The byte form keeps case, and a lower-case g is reversed but not complemented.
        Assert.Equal(Bytes("NgGT"), ReverseCompliment(Bytes("ACgN")))
    End Sub

    <Fact>
    Public Sub TrimTillNKeepsWhatStandsBeforeTheFirstN()
        Assert.Equal("ACG", TrimTillN("ACGNTTN"))
        Assert.Equal("", TrimTillN("NACG"))
        Assert.Equal("ACG", TrimTillN("ACG"))
        Assert.Equal("", TrimTillN(""))
    End Sub

    <Fact>
    Public Sub NucleotidesMapToIdsAndBack()
        ' The Char form matches upper case only, while the Integer and Byte forms also accept
        ' lower case. Anything else gives -1.
        Assert.Equal({0, 0, 1, 2, 3, -1}, {nt2ID("T"c), nt2ID("U"c), nt2ID("C"c), nt2ID("A"c), nt2ID("G"c), nt2ID("a"c)})
        Assert.Equal({0, 1, 2, 3, -1}, {nt2ID(Asc("u")), nt2ID(Asc("c")), nt2ID(Asc("A")), nt2ID(Asc("g")), nt2ID(Asc("N"))})
        Assert.Equal({0, 1, 2, 3, -1}, {nt2ID(CByte(Asc("t"))), nt2ID(CByte(Asc("C"))), nt2ID(CByte(Asc("a"))), nt2ID(CByte(Asc("G"))), nt2ID(CByte(Asc("-")))})
        Assert.Equal("TCAGN", System.Text.Encoding.ASCII.GetString({ID2ntByte(0), ID2ntByte(1), ID2ntByte(2), ID2ntByte(3), ID2ntByte(4)}))
        ' ID 4 and ID -1 both map back to N.
        Assert.Equal("TCAGN", New String({ID2ntChar(0), ID2ntChar(1), ID2ntChar(2), ID2ntChar(3), ID2ntChar(-1)}))
    End Sub

    <Fact>
    Public Sub StringIdIsTheBaseFourCodeOfItsBases()
        ' The first base is most significant: A, C, G give 2·16 + 1·4 + 3 = 39. Case is ignored,
        ' and an empty string gives 0.
        Assert.Equal(39, nt2ID("ACG"))
        Assert.Equal(Codon2ID("ACG"), nt2ID("acg"))
        Assert.Equal(2, nt2ID("A"))
        Assert.Equal(0, nt2ID(""))
    End Sub

    <Fact>
    Public Sub CodonIdsRoundTripAfterStartUp()
        BioinfoStartUp()
        For d As Integer = 0 To 63
            Assert.Equal(d, Codon2ID(ID2Codon(d)))
        Next
        Assert.Equal("ATG", ID2Codon(Codon2ID("aug")))
        ' Ids outside 0 to 63 give xxx, and a two-letter codon gives id 0.
        Assert.Equal("xxx", ID2Codon(64))
        Assert.Equal("xxx", ID2Codon(-1))
        Assert.Equal(0, Codon2ID("AC"))
    End Sub

    <Fact>
    Public Sub PositionIndexesEncodeUpToTheirWidth()
        ' CAG read from offset 2 gives 1·16 + 2·4 + 3 = 27, and sixteen G's set all 32 bits.
        Assert.Equal(27UI, Position2Index_32(Bytes("TTCAG"), 2, 3))
        Assert.Equal(UInteger.MaxValue, Position2Index_32(Bytes(New String("G"c, 16)), 0, 16))
        Assert.Equal(27UL, Position2Index_64(Bytes("CAG"), 0, 3))
        ' 26 G's and a C give 4^27 − 1 − 2, since the last base is 1 instead of 3.
        Assert.Equal(18014398509481981UL, Position2Index_64(Bytes(New String("G"c, 26) & "C"), 0, 27))
        Assert.Equal(ULong.MaxValue, Position2Index_64(Bytes(New String("G"c, 32)), 0, 32))
    End Sub

    <Fact>
    Public Sub TranslateAndCountCodons()
        Assert.Equal("MF-", Translate("ATGtttUAAgg"))
        ' ATG is 2·16 + 0 + 3 = 35 and TTT is 0, and the leftover g is dropped.
        Assert.Equal({35, 0}, Seq2Codons("atgTTTg"))
        Assert.Empty(Seq2Codons("AT"))
        Dim cu As Integer() = CodonUsage("ATGATGTTT")
        Assert.Equal(3, cu.Sum())
        Assert.Equal({2, 1}, {cu(35), cu(0)})
    End Sub

    <Fact>
    Public Sub RscuDividesEachCountByItsAminoAcidTotal()
        Dim cu(63) As Single
        ' Counts 2, 2 and 4 are divided by their shared total of 8. ATG's 3 stands alone and gives
        ' 1, and a total of 0 gives NaN.
        cu(48) = 2 : cu(49) = 2 : cu(50) = 4 : cu(35) = 3
        Dim r As Single() = RSCUfromCodonUsage(cu)
        Assert.Equal({0.25F, 0.25F, 0.5F, 0F}, r.Skip(48).Take(4).ToArray())
        Assert.Equal(1.0F, r(35))
        Assert.True(Single.IsNaN(r(0)))
    End Sub
End Class
