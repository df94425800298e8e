''' <summary>
''' Writes small files in each text format and checks what each reader returns. The multi-record
''' FASTA and FASTQ readers, and the NCBI annotation reader, return an empty record in slot 0 with
''' records from slot 1. The refFlat, refLink, IPI and FANSe readers start at slot 0, and the
''' single-record readers return one record. The sequence lines of a FASTA record are joined, and
''' the readers differ in which characters and cases they keep.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' Mixed case, spaces, an n run, a '-', a blank line and a header containing a space cover what
    ''' the FASTA readers treat differently.
    ''' </summary>
    Private Const Fasta As String = ">seq1 first" & vbLf & "ACgt nn" & vbLf & "  acg-T  " & vbLf & vbLf & ">seq2" & vbLf & "TTaa" & vbLf
    Private Const Fastq As String = "@r1" & vbLf & "ACGT" & vbLf & "+" & vbLf & "@I@I" & vbLf & "@r2" & vbLf & "GGCC" & vbLf & "+" & vbLf &
                                    "HHHH" & vbLf & "@r3" & vbLf & "TTAA" & vbLf & "+" & vbLf & "JJJJ" & vbLf

    Private Shared Function Seqs(ByVal f As FASTAstru()) As String()
        Return f.Select(Function(r) r.FASTAname & ":" & r.FASTAseq).ToArray()
    End Function

    <Fact>
    Public Sub FastaReadersKeepLettersAndCaseAsEachOneSays()
        Dim fn As String = WriteTemp("reads.fasta", Fasta)
        ' By default, spaces and '-' are dropped and the rest is upper-cased, so ACgt nn plus
        ' acg-T gives ACGTNNACGT. The name keeps everything after '>'.
        Assert.Equal({":", "seq1 first:ACGTNNACGT", "seq2:TTAA"}, Seqs(FASTAread(fn)))
        Assert.Equal({":", "seq1 first:ACgtnnacgT", "seq2:TTaa"}, Seqs(FASTAread(fn, True)))
        ' FASTAreadMasked keeps case like FASTAread with True, and FASTAread_allChar also keeps
        ' the '-'.
        Assert.Equal({":", "seq1 first:ACgtnnacgT", "seq2:TTaa"}, Seqs(FASTAreadMasked(fn)))
        Assert.Equal({":", "seq1 first:ACgtnnacg-T", "seq2:TTaa"}, Seqs(FASTAread_allChar(fn)))
        ' The record count is 2, one less than the length of the arrays above.
        Assert.Equal(2, FASTArecordCount(fn))
    End Sub

    <Fact>
    Public Sub TrnaReaderTurnsUIntoTDropsGapsAndMarksTheRestX()
        Dim fn As String = WriteTemp("trna.fasta", ">t1" & vbLf & "acgu.-n" & vbLf & ">t2" & vbLf & "GGUU" & vbLf)
        ' u becomes T, '.' and '-' are dropped and n becomes X, so acgu.-n gives ACGTX.
        Assert.Equal({":", "t1:ACGTX", "t2:GGTT"}, Seqs(FASTAreadtRNAmod(fn)))
    End Sub

    <Fact>
    Public Sub SimpleFastaReaderTakesTwoLinesARecord()
        Dim fn As String = WriteTemp("simple.fasta", ">a" & vbLf & "ACGT" & vbLf & ">b" & vbLf & "GG" & vbLf)
        ' Each record is one header line followed by one sequence line.
        Assert.Equal({":", "a:ACGT", "b:GG"}, Seqs(FASTAread_simple(fn)))
    End Sub

    <Fact>
    Public Sub SingleRecordReadersJoinTheLinesWithNothingAdded()
        Dim fn As String = WriteTemp("single.fasta", ">one" & vbCrLf & "AC gt" & vbCrLf & "NN" & vbCrLf)
        ' Lines are joined as they stand, keeping the space and the lower case. The CRLF ends do
        ' not enter the sequence.
        Assert.Equal("one:AC gtNN", Seqs({FASTAread_SingleLarge(fn)})(0))
        Assert.Equal("one:AC gtNN", Seqs({FASTAread_SingleSlow(fn)})(0))
    End Sub

    <Fact>
    Public Sub FastqReadersReadEveryRecord()
        Dim fn As String = WriteTemp("reads.fastq", Fastq)
        ' The first quality line, @I@I, starts with '@', yet it is not taken for a header and r2
        ' is still read next.
        Assert.Equal({":", "r1:ACGT", "r2:GGCC", "r3:TTAA"}, Seqs(FASTQread_simple(fn)))
        Assert.Equal("HHHH", FASTQread_simple(fn)(2).FASTQquality)
        ' With 1 and 0, every record is read.
        Assert.Equal({":", "r1:ACGT", "r2:GGCC", "r3:TTAA"}, Seqs(FASTQread(fn, 1, 0)))
        Assert.Equal(3, FASTQrecordCount(fn))
        Using sr As New StreamReader(fn)
            ' Each call consumes one four-line record from the open reader, so the second call
            ' returns r2.
            ReadOneFASTQ(sr)
            Dim r As FASTAstru = ReadOneFASTQ(sr)
            Assert.Equal("r2:GGCC:HHHH", r.FASTAname & ":" & r.FASTAseq & ":" & r.FASTQquality)
        End Using
    End Sub

    <Fact>
    Public Sub FastqReadTakesARangeAndNothingPastTheEnd()
        Dim fn As String = WriteTemp("range.fastq", Fastq)
        ' Records 2 to 3 land in slots 1 and 2, so f(2) is r3. A range past the last record leaves
        ' only slot 0.
        Dim f As FASTAstru() = FASTQread(fn, 2, 3)
        Assert.Equal({":", "r2:GGCC", "r3:TTAA"}, Seqs(f))
        Assert.Equal("JJJJ", f(2).FASTQquality)
        Assert.Equal({":"}, Seqs(FASTQread(fn, 5, 6)))
    End Sub

    <Fact>
    Public Sub FastaNamesAreListedFromSlotOne()
        Dim f As FASTAstru() = FASTAread(WriteTemp("names.fasta", Fasta))
        Using lb As New ListBox(), clb As New CheckedListBox()
            lb.Items.Add("old")
            ' The list is cleared first, so "old" is removed. Names are added from slot 1 on,
            ' skipping the empty slot 0, and nothing gets checked.
            ListFASTAname(f, lb)
            ListFASTAname(f, clb)
            Assert.Equal({"seq1 first", "seq2"}, lb.Items.Cast(Of String)().ToArray())
            Assert.Equal({"seq1 first", "seq2"}, clb.Items.Cast(Of String)().ToArray())
            Assert.Equal(0, clb.CheckedItems.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RefFlatAndRefLinkTablesAreRead()
        Dim flat As String = WriteTemp("refFlat.txt",
            "GENE1" & vbTab & "NM_000014" & vbTab & "chr1" & vbTab & "+" & vbTab & "100" & vbTab & "500" & vbTab & "150" & vbTab & "450" & vbTab & "2" & vbTab & "100,300," & vbTab & "200,500," & vbLf &
            "GENE2" & vbTab & "NM_2" & vbTab & "chr2" & vbTab & "-" & vbTab & "10" & vbTab & "90" & vbTab & "20" & vbTab & "80" & vbTab & "1" & vbTab & "10," & vbTab & "90," & vbLf)
        ' Fields are tab-separated. The comma after the last exon coordinate leaves one extra
        ' element, read as 0.
        Dim r As UCSCrefFlatFormat() = refFlatRead(flat)
        Assert.Equal(2, r.Length)
        Assert.Equal("GENE1 NM_000014 chr1 + 100 500 150 450 2", String.Join(" ", r(0).geneName, r(0).name, r(0).chr, r(0).strand, r(0).txStart, r(0).txEnd, r(0).cdsStart, r(0).cdsEnd, r(0).exonCount))
        Assert.Equal({100UI, 300UI, 0UI}, r(0).exonStarts)
        Assert.Equal({200UI, 500UI, 0UI}, r(0).exonEnds)
        Assert.Equal("-", r(1).strand)
        Assert.Equal({90UI, 0UI}, r(1).exonEnds)

        Dim link As String = WriteTemp("refLink.txt",
            "GENE1" & vbTab & "product one" & vbTab & "NM_000014" & vbTab & "NP_000005" & vbTab & "2" & vbTab & "3" & vbTab & "4" & vbTab & "103950" & vbLf &
            "GENE2" & vbTab & "product two" & vbTab & "NM_2" & vbTab & "NP_7" & vbTab & "8" & vbTab & "9" & vbTab & "10" & vbTab & "0" & vbLf & vbLf)
        Dim k As UCSCrefLinkStru() = refLinkRead(link)
        ' The trailing blank line adds no record.
        Assert.Equal(2, k.Length)
        ' Each integer form is the digits after the prefix without leading zeros: NM_000014 gives
        ' 14 and NP_000005 gives 5.
        Assert.Equal("product one NM_000014 14 NP_000005 5 2 3 4 103950", String.Join(" ", k(0).product, k(0).mrnaAcc, k(0).mrnaAccInt, k(0).protAcc, k(0).protAccInt, k(0).geneID, k(0).prodID, k(0).locusLinkId, k(0).omimId))
        Assert.Equal("GENE2 2 7", String.Join(" ", k(1).name, k(1).mrnaAccInt, k(1).protAccInt))
    End Sub

    <Fact>
    Public Sub IpiCrossReferencesSkipCommentLinesAndTakeTheFirstIdOfEachList()
        ' Counting columns from 0: column 2 is the IPI id, 4 holds the SwissProt id after ':', 5
        ' the TrEMBL list, 6 RefSeq, 8 the HIT list and 15 the GI list.
        Dim cols1 As String() = {"H", "x", "IPI00000001.2", "x", "xxxx:P12345", "ENSP0001;ENSP0002", "NP_000123", "x", "HIT000042;HIT9", "", "", "", "", "", "", "GI:4501;GI:99"}
        Dim cols2 As String() = {"H", "x", "IPI00000002.1", "x", "xxxx:Q1", "x;ENSP0007", "x", "x", "", "", "", "", "", "", "", "GI:77"}
        Dim fn As String = WriteTemp("xref.txt", "#comment" & vbLf & String.Join(vbTab, cols1) & vbLf & String.Join(vbTab, cols2) & vbLf)
        Dim x As IPIxrefStru() = IPIxrefRead(fn)
        ' The '#' line is skipped. From each ';' list the first id is taken and 'x' entries are
        ' passed over, so x;ENSP0007 gives ENSP0007 and 7, while a lone x gives empty and 0.
        Assert.Equal(2, x.Length)
        Assert.Equal("IPI00000001.2 P12345 ENSP0001 1 NP_000123 123 HIT000042 42 4501 4501", String.Join(" ", x(0).IPIid, x(0).SwissProtID, x(0).TrEMBLid, x(0).TrEMBLidInt, x(0).RefSeqID, x(0).RefSeqIDInt, x(0).HITid, x(0).HITidInt, x(0).giID, x(0).giIDInt))
        Assert.Equal("IPI00000002.1 ENSP0007 7  0  0 77", String.Join(" ", x(1).IPIid, x(1).TrEMBLid, x(1).TrEMBLidInt, x(1).RefSeqID, x(1).RefSeqIDInt, x(1).HITid, x(1).HITidInt, x(1).giID))
    End Sub

    <Fact>
    Public Sub NcbiBacterialAnnotationFillsEachGeneFromItsFeatures()
        ' 21 spaces indent the qualifier lines under each feature.
        Dim q As String = Space(21)
        Dim fn As String = WriteTemp("annotation.txt", String.Join(vbLf,
            "LOCUS       test", "     source          1..100",
            "     gene            1..30", q & "/gene=""abcA""", q & "/locus_tag=""b0001""", q & "/db_xref=""GeneID:944742""",
            "     CDS             1..30", q & "/product=""first line of", q & "product""", q & "/protein_id=""NP_1.1""",
            q & "/note=""a note", q & "that goes", q & "on""", q & "/db_xref=""GI:49175990""",
            "     gene            complement(40..90)", q & "/gene=""rnaB""",
            "     rRNA            complement(40..90)", q & "/product=""16S ribosomal RNA""", "ORIGIN", "//"))
        Dim a As NCBIbacteriaAnnotationStru() = NCBIbacteriaAnnotationRead(fn)
        ' Slot 0 stays empty, each gene feature starts a record, and the CDS or rRNA that follows
        ' sets geneType.
        Assert.Equal(3, a.Length)
        Assert.Equal("1 30 False abcA b0001 944742 CDS 1 30 NP_1.1", String.Join(" ", a(1).geneStart, a(1).geneEnd, a(1).compliment, a(1).geneName, a(1).geneLocusTag, a(1).geneID, a(1).geneType, a(1).CDSstart, a(1).CDSend, a(1).protein_ID))
        ' Qualifier values that run over several lines are joined with single spaces.
        Assert.Equal("first line of product", a(1).Product)
        Assert.Equal("a note that goes on", a(1).Note)
        ' complement(40..90) sets compliment and keeps both ends, and CDSstart stays 0 for an rRNA
        ' gene.
        Assert.Equal("40 90 True rnaB rRNA 0 16S ribosomal RNA", String.Join(" ", a(2).geneStart, a(2).geneEnd, a(2).compliment, a(2).geneName, a(2).geneType, a(2).CDSstart, a(2).Product))
        Assert.Equal("", GetQuoteContent("no quote"))
    End Sub

    <Fact>
    Public Sub FanseResultsAreReadTwoLinesARecord()
        ' The first line holds name and sequence; the second holds the strand letter, reference
        ' name, error count and position. R sets rev.
        Dim fn As String = WriteTemp("result.fanse", "read1" & vbTab & "ACGT" & vbLf & "F" & vbTab & "chr1" & vbTab & "0" & vbTab & "100" & vbLf &
                                                     "read2" & vbTab & "GGCC" & vbLf & "R" & vbTab & "chr2" & vbTab & "2" & vbTab & "7" & vbLf)
        Dim r As FANSeResultStru() = ReadFANSeResult(fn)
        Assert.Equal(2, r.Length)
        Assert.Equal("read1 ACGT False chr1 0 100", String.Join(" ", r(0).name, r(0).seq, r(0).rev, r(0).refname, r(0).err, r(0).pos))
        Assert.Equal("read2 GGCC True chr2 2 7", String.Join(" ", r(1).name, r(1).seq, r(1).rev, r(1).refname, r(1).err, r(1).pos))
        ' The same line pair can also be parsed without a file.
        Dim one As FANSeResultStru = ReadOneFANSeResult("read3" & vbTab & "TT", "F" & vbTab & "chr3" & vbTab & "1" & vbTab & "5")
        Assert.Equal("read3 TT False chr3 1 5", String.Join(" ", one.name, one.seq, one.rev, one.refname, one.err, one.pos))
    End Sub
End Class
