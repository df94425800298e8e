''' <summary>
''' Collects sequence utilities that work on in-memory strings and byte arrays. There are readers
''' that turn FASTA, FASTQ, tab-separated annotation tables and a two-line result format into arrays
''' of structures; conversions between nucleotide letters, numeric IDs and codons; read trimming;
''' and several alignment and word-search routines that fill an AlignmentResultStru. Most FASTA and
''' FASTQ readers scan the file twice, first counting headers to size the array and then filling it,
''' and the array readers leave element 0 empty so records start at index 1. BioinfoStartUp must run
''' before ID2Codon, because it fills the shared codonID_letter table that ID2Codon reads. The
''' matrix-based aligners score cells, trace back from the highest one, and then pad the rows with
''' flanking letters or blanks so sequences, marker line and qualities line up column for column.
''' </summary>
Module Bioinfo

    ''' <summary>
    ''' One sequence record: the header text, the sequence, and for FASTQ input the quality line.
    ''' </summary>
    Public Structure FASTAstru
        ''' <summary>
        ''' Header line with its first character removed, whatever that character is ('&gt;' or '@'
        ''' in well-formed files).
        ''' </summary>
        Dim FASTAname As String
        Dim FASTAseq As String
        ''' <summary>
        ''' Set only by the FASTQ readers and PrefilterOneRead; the FASTA readers leave it Nothing.
        ''' </summary>
        Dim FASTQquality As String
    End Structure

    ''' <summary>
    ''' Output of the alignment routines. In aligns, '|' marks identical letters, '!' a column
    ''' counted as a match only because one side is 'X', and '.' a mismatch; the gapped routines
    ''' also use '-', '~' or '_' for gap columns, and blanks mark padding.
    ''' </summary>
    Public Structure AlignmentResultStru
        Dim seq1 As String
        Dim seq2 As String
        Dim qual1 As String
        Dim qual2 As String
        Dim aligns As String
        Dim match As Integer
        Dim mismatch As Integer
        Dim gap As Integer
        ''' <summary>
        ''' The meaning varies by routine: the fraction of matching positions in
        ''' FastPairwiseAlignment, 2*match minus mismatch in FastPairwiseAlignment2, and the best
        ''' matrix cell value in the matrix-based routines.
        ''' </summary>
        Dim score As Double
        ''' <summary>
        ''' Number of columns in the aligned block, without flanks or padding; set by the FASTQ
        ''' routines and by PairwiseAlignment_SW2 when it builds strings.
        ''' </summary>
        Dim alignLength As Integer
    End Structure

#Region "codon related"
    ''' <summary>
    ''' Codon text for each ID 0..63, where ID = 16*first + 4*second + third with T=0, C=1, A=2,
    ''' G=3, so ID 0 is TTT and ID 63 is GGG. It holds Nothing until BioinfoStartUp runs.
    ''' </summary>
    Public codonID_letter(63) As String

    ''' <summary>
    ''' Must run once before ID2Codon, which reads codonID_letter. The nested loops produce the same
    ''' base-4 order that Codon2ID, nt2ID and Translate use, so ID2Codon(Codon2ID(c)) gives back c
    ''' for any upper-case T/C/A/G codon.
    ''' </summary>
    Public Sub BioinfoStartUp()
        Dim i, j, k As Integer
        Dim letters As String = "TCAG"

        For i = 0 To 3
            For j = 0 To 3
                For k = 0 To 3
                    ' Example: i=2 (A), j=0 (T), k=3 (G) fills index 32+0+3 = 35 with the text
                    ' ATG.
                    codonID_letter(i * 16 + j * 4 + k) = letters(i) + letters(j) + letters(k)
                Next
            Next
        Next
    End Sub
#End Region

#Region "read FASTA format file"
    ''' <summary>
    ''' Reads a multi-record FASTA file into f(1..count). The first pass counts trimmed lines that
    ''' begin with '&gt;' to size the array, and the second pass fills names and sequences. Sequence
    ''' lines go through MakeItRAW_letter, so digits, spaces, '-' and '*' are dropped. Letters are
    ''' upper-cased unless masked is True, which keeps lower-case (soft-masked) regions as they are.
    ''' </summary>
    Public Function FASTAread(ByVal filename As String, Optional ByVal masked As Boolean = False) As FASTAstru()
        ' FileShare.ReadWrite lets the file be opened even while another process holds it open for
        ' writing.
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim lastLine As String
        Dim t As Text.StringBuilder
        Dim count As Integer = 0
        Dim f As FASTAstru()
        Dim i As Integer

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then
                If lastLine(0) = ">" Then
                    count = count + 1
                End If
            End If
        Loop
        ' The counting stream is closed and a new one is opened, so the second pass starts again
        ' at the first byte.
        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ' With count headers, ReDim gives indexes 0..count; records fill 1..count, and a file with
        ' no header gives only the empty element 0.
        ReDim f(count)
        i = 0

        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then

                If lastLine(0) = ">" Then
                    ' A record's sequence is stored only when the next header appears. The record
                    ' still open at end of file is stored after the loop.
                    If i > 0 Then
                        f(i).FASTAseq = t.ToString
                    End If

                    i = i + 1
                    f(i).FASTAname = Mid(lastLine, 2)
                    ' Each record gets a fresh builder that reserves room for ten million
                    ' characters, so long sequences grow without repeated reallocation.
                    t = New Text.StringBuilder(10000000)

                Else
                    If masked = True Then
                        t.Append(MakeItRAW_letter(lastLine))
                    Else
                        t.Append(MakeItRAW_letter(lastLine).ToUpper)
                    End If
                End If
            End If
        Loop

        ' Stores the last record, which no later header flushes.
        f(i).FASTAseq = t.ToString

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()
        Return f
    End Function


    ''' <summary>
    ''' Same two-pass layout as FASTAread, but each sequence character is normalized byte by byte
    ''' after upper-casing. A, G, C and T are kept, U becomes T, '-' and '.' are dropped, and every
    ''' other byte becomes 'X'. Example: the line 'gcU.a-N' yields 'GCTAX'.
    ''' </summary>
    Public Function FASTAreadtRNAmod(ByVal filename As String) As FASTAstru()
        Dim Bytes As Byte()

        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim i, n As Integer
        Dim lastLine As String
        Dim count As Integer = 0
        Dim f As FASTAstru()

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then
                If lastLine(0) = ">" Then
                    count = count + 1
                End If
            End If
        Loop
        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ReDim f(count)
        Dim t As New Text.StringBuilder(1000)
        i = 0
        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then

                If lastLine(0) = ">" Then
                    If i > 0 Then
                        f(i).FASTAseq = t.ToString
                    End If

                    i = i + 1
                    f(i).FASTAname = Mid(lastLine, 2)
                    t = New Text.StringBuilder(1000)

                Else
                    ' ASCII encoding turns any non-ASCII character into '?', which then falls to
                    ' the Else branch and becomes 'X'.
                    Bytes = Text.Encoding.ASCII.GetBytes(lastLine.ToUpper)
                    For n = 0 To Bytes.GetUpperBound(0)
                        Select Case Bytes(n)
                            Case Asc("A"), Asc("G"), Asc("C"), Asc("T")
                                t.Append(Chr(Bytes(n)))
                            Case Asc("U")
                                t.Append("T")
                            ' Gap and placeholder characters: the empty case drops them, so the
                            ' sequence is shorter than the input line.
                            Case Asc("-"), Asc(".")
                            Case Else
                                t.Append("X")
                        End Select
                    Next
                End If
            End If
        Loop

        f(i).FASTAseq = t.ToString

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()
        Return f
    End Function
    ''' <summary>
    ''' Behaves like FASTAread with masked set to True. Letters keep their original case, so
    ''' lower-case masked regions survive, and all non-letters are removed by MakeItRAW_letter.
    ''' </summary>
    Public Function FASTAreadMasked(ByVal filename As String) As FASTAstru()

        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim lastLine As String
        Dim t As Text.StringBuilder
        Dim count As Integer = 0
        Dim f As FASTAstru()
        Dim i As Integer

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then
                If lastLine(0) = ">" Then
                    count = count + 1
                End If
            End If
        Loop
        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ReDim f(count)

        i = 0
        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then

                If lastLine(0) = ">" Then
                    If i > 0 Then
                        f(i).FASTAseq = t.ToString
                    End If

                    i = i + 1
                    f(i).FASTAname = Mid(lastLine, 2)
                    t = New Text.StringBuilder(10000000)

                Else
                    ' Append returns the same builder, so assigning the result back to t leaves t
                    ' pointing at the same object.
                    t = t.Append(MakeItRAW_letter(lastLine))
                End If
            End If
        Loop

        f(i).FASTAseq = t.ToString

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()
        Return f
    End Function

    ''' <summary>
    ''' Two-pass reader that keeps every non-space character of the sequence lines, unlike
    ''' FASTAread, which keeps letters only. Digits, '-', '*' and the like survive, and case is left
    ''' unchanged. Lines are joined by string concatenation directly into the record's FASTAseq.
    ''' </summary>
    Public Function FASTAread_allChar(ByVal filename As String) As FASTAstru()
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim lastLine As String
        Dim count As Integer = 0
        Dim f As FASTAstru()
        Dim i As Integer

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then
                If lastLine(0) = ">" Then
                    count = count + 1
                End If
            End If
        Loop

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ReDim f(count)
        i = 0
        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            lastLine = Trim(sr.ReadLine)

            If lastLine.Length > 0 Then

                If lastLine(0) = ">" Then
                    i = i + 1
                    f(i).FASTAname = Mid(lastLine, 2)
                Else
                    ' The line is already trimmed, so only inner spaces remain; the Replace loop
                    ' after the file is closed strips those.
                    f(i).FASTAseq = f(i).FASTAseq + Trim(lastLine)
                End If
            End If
        Loop

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ' Runs over records 1..count only, matching the fill order above.
        For i = 1 To count
            f(i).FASTAseq = f(i).FASTAseq.Replace(" ", "")
        Next

        Return f
    End Function

    ''' <summary>
    ''' Assumes exactly two lines per record, a header and one sequence line, with no blank lines in
    ''' between. The first pass counts line pairs, and the second reads them back as name and
    ''' sequence. Nothing is trimmed or filtered.
    ''' </summary>
    Public Function FASTAread_simple(ByVal filename As String) As FASTAstru()
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim q As String
        Dim count As Integer = 0
        Dim f As FASTAstru()
        Dim i As Integer

        ' Each iteration consumes two lines, so an odd final line still counts as one record; that
        ' record's sequence is read back as Nothing in the second pass.
        Do Until sr.EndOfStream
            q = sr.ReadLine
            q = sr.ReadLine
            count = count + 1
        Loop
        sr.Close()
        reader.Close()

        ReDim f(count)
        i = 0

        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            i = i + 1
            f(i).FASTAname = Mid(sr.ReadLine, 2)
            f(i).FASTAseq = sr.ReadLine
        Loop

        sr.Close()
        reader.Close()
        Return f
    End Function

#End Region


#Region "read FASTQ format file"
    ''' <summary>
    ''' Reads a FASTQ file whose records are exactly four lines: header, sequence, separator and
    ''' quality. The first pass counts groups of four lines, and the second fills f(1..count),
    ''' discarding each separator line. Multi-line sequences or blank lines shift every later
    ''' record.
    ''' </summary>
    Public Function FASTQread_simple(ByVal filename As String) As FASTAstru()
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)

        Dim q As String
        Dim count As Integer = 0
        Dim f As FASTAstru()
        Dim i As Integer

        Do Until sr.EndOfStream
            ' i is reused as the line counter within a record; it is reset to 0 before the fill
            ' pass.
            For i = 1 To 4
                q = sr.ReadLine
            Next
            count = count + 1
        Loop
        sr.Close()
        reader.Close()

        ReDim f(count)
        i = 0

        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            i = i + 1
            f(i).FASTAname = Mid(sr.ReadLine, 2)
            f(i).FASTAseq = sr.ReadLine
            q = sr.ReadLine
            f(i).FASTQquality = sr.ReadLine
        Loop

        sr.Close()
        reader.Close()
        Return f
    End Function

    ''' <summary>
    ''' Returns records Anfang through Ende, counted from 1 by headers, in f(1..Ende-Anfang+1). When
    ''' Ende is 0, the whole file is first read to estimate the record count from line feeds, and
    ''' reading then runs to the last record. If the file ends before the Anfang-th header is found,
    ''' a one-element empty array is returned.
    ''' </summary>
    Public Function FASTQread(ByVal filename As String, ByVal Anfang As Long, ByVal Ende As Long) As FASTAstru()
        Dim f As FASTAstru()
        Dim reader As System.IO.FileStream
        Dim sr As IO.StreamReader
        Dim allLines As String
        Dim lastLine As String
        Dim count As Integer
        Dim i As Integer

        If Ende = 0 Then
            reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            sr = New IO.StreamReader(reader)

            allLines = sr.ReadToEnd
            count = 0
            i = -1

            ' Each record takes four lines, so the line feeds are counted; a '@' in a quality line
            ' is not a header. Rounding to the nearest record lets a missing last line feed or one
            ' blank line at the end add no record.
            Do
                i = allLines.IndexOf(vbLf, i + 1)
                If i >= 0 Then count = count + 1
            Loop While i >= 0

            ' Example: 8 records ending with a line feed give 32 line feeds and (32+2)\4 = 8.
            ' Without the final line feed there are 31, and (31+2)\4 = 8 as well.
            Ende = (count + 2) \ 4
            ' Drops the whole-file string before the second pass opens the file again.
            allLines = ""
            sr.Close()
            reader.Close()
            sr.Dispose()
            reader.Dispose()
        End If

        ' Example: Anfang=3 and Ende=5 give f(0..3), with records 3, 4 and 5 in f(1), f(2) and
        ' f(3).
        ReDim f(Ende - Anfang + 1)

        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        count = 0

        ' Reads lines until the Anfang-th line starting with '@'; at exit, lastLine holds that
        ' header. The three lines after each earlier header are passed over, so a quality line
        ' that starts with '@' is not counted.
        Do
            lastLine = sr.ReadLine
            If lastLine.StartsWith("@") Then count = count + 1
            If count = Anfang Then Exit Do
            If lastLine.StartsWith("@") Then
                sr.ReadLine()
                sr.ReadLine()
                sr.ReadLine()
            End If

            ' Reaching the end here means fewer than Anfang headers exist.
            If sr.EndOfStream Then
                sr.Close()
                reader.Close()
                Return New FASTAstru(0) {}
            End If
        Loop

        ' count now indexes f. lastLine already holds the first wanted header, so the loop tests
        ' it before reading anything further.
        count = 0
        Do
            If lastLine.StartsWith("@") Then
                count = count + 1
                f(count).FASTAname = Mid(lastLine, 2)
                f(count).FASTAseq = sr.ReadLine
                ' The separator line goes into lastLine and is overwritten by the next ReadLine.
                lastLine = sr.ReadLine
                f(count).FASTQquality = sr.ReadLine
            End If

            ' Stops after Ende-Anfang+1 records or at end of file, whichever comes first.
            If sr.EndOfStream = True Or count = Ende - Anfang + 1 Then Exit Do
            lastLine = sr.ReadLine
        Loop

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()
        Return f
    End Function

    ''' <summary>
    ''' Reads the next four lines from the caller's open reader as one record and leaves the reader
    ''' at the start of the following record. The reader is shared state: PrefilterOneRead calls
    ''' this once per read, and the caller must check EndOfStream before each call.
    ''' </summary>
    Public Function ReadOneFASTQ(ByRef sr As IO.StreamReader) As FASTAstru
        Dim t1, t2, t3, t4 As String
        Dim f As FASTAstru

        t1 = sr.ReadLine
        t2 = sr.ReadLine
        t3 = sr.ReadLine
        t4 = sr.ReadLine

        f.FASTAname = Mid(t1, 2)
        f.FASTAseq = t2
        f.FASTQquality = t4
        Return f
    End Function


    ''' <summary>
    ''' Single pass that counts lines beginning with '&gt;'. Unlike the readers, lines are not
    ''' trimmed first, so a header with leading spaces is not counted.
    ''' </summary>
    Public Function FASTArecordCount(ByVal filename As String) As Long
        Dim count As Long = 0
        Dim lastLine As String
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            lastLine = sr.ReadLine

            If lastLine.StartsWith(">") Then
                count = count + 1
            End If
        Loop

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()
        Return count
    End Function

    ''' <summary>
    ''' Single pass over a FASTQ file that returns the record count as a Long, so counts beyond the
    ''' Integer range do not overflow.
    ''' </summary>
    Public Function FASTQrecordCount(ByVal filename As String) As Long

        Dim count As Long = 0
        Dim lastLine As String
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)

        Do Until sr.EndOfStream
            lastLine = sr.ReadLine

            ' The sequence, '+' and quality lines of the record are passed over, so a quality
            ' line that starts with '@' is not counted.
            If lastLine.StartsWith("@") Then
                count = count + 1
                sr.ReadLine()
                sr.ReadLine()
                sr.ReadLine()
            End If
        Loop

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()
        Return count

    End Function

    ''' <summary>
    ''' Reads a single-record FASTA file. The first line is the header, and everything after it
    ''' becomes the sequence with line feeds and carriage returns removed. Spaces, case and any
    ''' further '&gt;' lines are kept, so a second record would be merged into the first sequence.
    ''' </summary>
    Public Function FASTAread_SingleLarge(ByVal filename As String) As FASTAstru
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)

        Dim s As String
        Dim name As String

        s = sr.ReadLine
        name = Mid(s, 2)

        s = sr.ReadToEnd
        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ' Removing both characters handles both LF and CRLF line endings.
        s = s.Replace(vbLf, "")
        s = s.Replace(Chr(13), "")

        Dim f As FASTAstru
        f.FASTAname = name
        f.FASTAseq = s

        Return f
    End Function


    ''' <summary>
    ''' Also reads a single-record file, but builds the sequence in a byte array. The array is sized
    ''' by a first pass that sums trimmed line lengths; the second pass then copies each trimmed
    ''' line's ASCII bytes at a running offset.
    ''' </summary>
    Public Function FASTAread_SingleSlow(ByVal filename As String) As FASTAstru
        Dim reader As New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim lastLine As String
        Dim b, a As Byte()
        Dim name As String
        Dim i, count As Long
        Dim f As FASTAstru

        lastLine = sr.ReadLine
        name = Mid(lastLine, 2)

        count = 0
        Do While sr.EndOfStream = False
            count = count + Trim(sr.ReadLine).Length
        Loop

        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ' count is the total sequence length, so b spans indexes 0..count-1. A file with only a
        ' header gives ReDim b(-1), a zero-length array and an empty sequence.
        ReDim b(count - 1)

        reader = New System.IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(reader)

        ' Skips the header again before copying.
        lastLine = sr.ReadLine
        count = 0

        Do Until sr.EndOfStream = True
            lastLine = Trim(sr.ReadLine)
            a = System.Text.ASCIIEncoding.ASCII.GetBytes(lastLine)

            For i = 0 To lastLine.Length - 1
                b(count + i) = a(i)
            Next
            ' After the For loop, i equals the line length, so the offset advances by exactly the
            ' bytes copied. Example: lines of 60 and 40 characters place the second line at offset
            ' 60 and end at 100; an empty line adds 0.
            count = count + i
        Loop
        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        f.FASTAname = name
        f.FASTAseq = System.Text.ASCIIEncoding.ASCII.GetString(b)
        Return f
    End Function
#End Region

#Region "list FASTA names"
    ''' <summary>
    ''' Fills the list with the names of f(1) onward, all unchecked, following the reader convention
    ''' that f(0) is empty.
    ''' </summary>
    Public Sub ListFASTAname(ByRef f As FASTAstru(), ByRef clbox As CheckedListBox)
        clbox.Items.Clear()
        Dim i As Integer

        For i = 1 To f.GetUpperBound(0)
            clbox.Items.Add(f(i).FASTAname, False)
        Next
    End Sub

    ''' <summary>
    ''' ListBox form of the same listing, which also skips f(0).
    ''' </summary>
    Public Sub ListFASTAname(ByRef f As FASTAstru(), ByRef clbox As ListBox)
        clbox.Items.Clear()
        Dim i As Integer

        For i = 1 To f.GetUpperBound(0)
            clbox.Items.Add(f(i).FASTAname)
        Next
    End Sub
#End Region


#Region "read UCSC related format file: refFlat.txt, refMrna.txt, refLink.txt, and xref.txt"
    ''' <summary>
    ''' One transcript row: names, chromosome, strand, transcript and coding bounds, and the
    ''' per-exon starts and ends. Each exon array has exonCount+1 slots, because ReDim takes an
    ''' upper bound.
    ''' </summary>
    Public Structure UCSCrefFlatFormat
        Dim geneName As String
        Dim name As String
        Dim chr As String
        Dim strand As Char
        Dim txStart As UInteger
        Dim txEnd As UInteger
        Dim cdsStart As UInteger
        Dim cdsEnd As UInteger
        Dim exonCount As UInteger
        Dim exonStarts As UInteger()
        Dim exonEnds As UInteger()
    End Structure

    ''' <summary>
    ''' Parses a tab-separated file of at least eleven columns into one structure per line, starting
    ''' at index 0. Numeric columns go through Val, which reads the leading number and gives 0 for
    ''' text with none. Exon lists are comma-separated, and a non-digit first character of an entry
    ''' is dropped before Val.
    ''' </summary>
    Public Function refFlatRead(ByVal filename As String) As UCSCrefFlatFormat()
        Dim allLines As String()
        Dim s1 As String()
        Dim t1 As String()
        Dim t2 As String()
        Dim i As Integer
        Dim j As Integer
        Dim refFlat As UCSCrefFlatFormat()

        allLines = System.IO.File.ReadAllLines(filename)
        j = allLines.GetUpperBound(0)
        ' ReadAllLines gives an empty string for a final blank line. In VB an empty string
        ' compares equal to Nothing, so that line is left out; only the last line gets this check.
        If allLines(j) = Nothing Then j = j - 1

        ReDim refFlat(j)
        For i = 0 To j
            s1 = allLines(i).Split(vbTab)
            refFlat(i).geneName = s1(0)
            refFlat(i).name = s1(1)
            refFlat(i).chr = s1(2)
            refFlat(i).strand = s1(3).Chars(0)
            refFlat(i).txStart = Val(s1(4))
            refFlat(i).txEnd = Val(s1(5))
            refFlat(i).cdsStart = Val(s1(6))
            refFlat(i).cdsEnd = Val(s1(7))
            refFlat(i).exonCount = Val(s1(8))
            ' Exon lists end with a comma, so n values split into n+1 pieces, and exonCount as the
            ' upper bound gives exactly n+1 slots. Example: '10,20,' splits into '10', '20' and ''
            ' and fills indexes 0..2.
            ReDim refFlat(i).exonStarts(refFlat(i).exonCount)
            ReDim refFlat(i).exonEnds(refFlat(i).exonCount)

            t1 = s1(9).Split(",")
            ' j is reused as the exon index. VB evaluates the outer loop's upper bound once when
            ' the For starts, so changing j here does not change the number of rows read.
            For j = 0 To t1.GetUpperBound(0)
                ' The empty element after the final comma gives 0. Any other element that does
                ' not start with a digit loses its first character before Val.
                If t1(j) = "" OrElse Char.IsDigit(t1(j).Chars(0)) Then
                    refFlat(i).exonStarts(j) = Val(t1(j))
                Else
                    refFlat(i).exonStarts(j) = Val(Mid(t1(j), 2))
                End If
            Next

            ' Exon ends follow the same rules as the starts.
            t2 = s1(10).Split(",")
            For j = 0 To t2.GetUpperBound(0)
                If t2(j) = "" OrElse Char.IsDigit(t2(j).Chars(0)) Then
                    refFlat(i).exonEnds(j) = Val(t2(j))
                Else
                    refFlat(i).exonEnds(j) = Val(Mid(t2(j), 2))
                End If
            Next

        Next

        Return refFlat
    End Function

    ''' <summary>
    ''' One link row. The two Int fields hold the numeric part of the accession text from its fourth
    ''' character on.
    ''' </summary>
    Public Structure UCSCrefLinkStru
        Dim name As String
        Dim product As String
        Dim mrnaAcc As String
        Dim mrnaAccInt As Long
        Dim protAcc As String
        Dim protAccInt As Long
        Dim geneID As UInteger
        Dim prodID As UInteger
        Dim locusLinkId As UInteger
        Dim omimId As UInteger
    End Structure

    ''' <summary>
    ''' Reads a tab-separated table of at least eight columns into one structure per line from index
    ''' 0, with the same trailing-blank-line rule as refFlatRead.
    ''' </summary>
    Public Function refLinkRead(ByVal filename As String) As UCSCrefLinkStru()
        Dim allLines As String()
        Dim s1 As String()
        Dim i As Integer
        Dim j As Integer
        Dim refLinks As UCSCrefLinkStru()

        allLines = System.IO.File.ReadAllLines(filename)
        j = allLines.GetUpperBound(0)
        If allLines(j) = Nothing Then j = j - 1
        ReDim refLinks(j)

        For i = 0 To j
            s1 = allLines(i).Split(vbTab)
            refLinks(i).name = s1(0)
            refLinks(i).product = s1(1)
            refLinks(i).mrnaAcc = s1(2)
            ' Mid from position 4 skips a three-character prefix before Val, so 'XX_000123' gives
            ' 123. A version suffix such as '.2' is read as a fraction, which the conversion to
            ' Long rounds away.
            refLinks(i).mrnaAccInt = Val(Mid(s1(2), 4))
            refLinks(i).protAcc = s1(3)
            refLinks(i).protAccInt = Val(Mid(s1(3), 4))
            refLinks(i).geneID = Val(s1(4))
            refLinks(i).prodID = Val(s1(5))
            refLinks(i).locusLinkId = Val(s1(6))
            refLinks(i).omimId = Val(s1(7))
        Next

        Return refLinks
    End Function

    ''' <summary>
    ''' Cross-reference row. Each id string is the token cut from its column, and each Int field is
    ''' that token's numeric part; both are "" and 0 when the token is absent.
    ''' </summary>
    Public Structure IPIxrefStru
        Dim IPIid As String
        Dim IPIidInt As Long
        Dim SwissProtID As String
        Dim TrEMBLid As String
        Dim TrEMBLidInt As Long
        Dim RefSeqID As String
        Dim RefSeqIDInt As Long
        Dim HITid As String
        Dim HITidInt As Long
        Dim giID As String
        Dim giIDInt As Long
    End Structure

    ''' <summary>
    ''' Parses a tab-separated table of at least sixteen columns and skips lines starting with '#'.
    ''' Four columns are searched for a fixed prefix, and the token runs from that prefix up to the
    ''' next ';' or the end of the column. The output is packed: n counts the rows kept, and the
    ''' array is cut to n elements at the end.
    ''' </summary>
    Public Function IPIxrefRead(ByVal filename As String) As IPIxrefStru()
        Dim allLines As String()
        Dim s1 As String()
        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim k As Integer
        Dim v As Integer
        Dim xrefs As IPIxrefStru()

        allLines = System.IO.File.ReadAllLines(filename)
        j = allLines.GetUpperBound(0)
        If allLines(j) = Nothing Then j = j - 1
        ReDim xrefs(j)
        n = 0

        For i = 0 To j
            If allLines(i).StartsWith("#") = False Then
                s1 = allLines(i).Split(vbTab)
                xrefs(n).IPIid = s1(2)
                ' Mid from position 6 drops the first five characters of column 4.
                xrefs(n).SwissProtID = Mid(s1(4), 6)

                k = s1(5).IndexOf("ENSP")
                If k >= 0 Then
                    v = s1(5).IndexOf(";", k)
                    If v > k Then
                        ' IndexOf is 0-based and Mid is 1-based, so Mid(s, k+1, v-k) takes the
                        ' text from the prefix up to, but not including, the ';'. Example:
                        ' 'ab;ENSP00001;x' has k=3 and v=12, giving 'ENSP00001'.
                        xrefs(n).TrEMBLid = Mid(s1(5), k + 1, v - k)
                    Else
                        xrefs(n).TrEMBLid = Mid(s1(5), k + 1)
                    End If
                    ' Skips the four-letter prefix before Val: 'ENSP00001' gives 1.
                    xrefs(n).TrEMBLidInt = Val(Mid(xrefs(n).TrEMBLid, 5))
                Else
                    xrefs(n).TrEMBLid = ""
                    xrefs(n).TrEMBLidInt = 0
                End If


                k = s1(6).IndexOf("NP_")
                If k >= 0 Then
                    v = s1(6).IndexOf(";", k)
                    If v > k Then
                        xrefs(n).RefSeqID = Mid(s1(6), k + 1, v - k)
                    Else
                        xrefs(n).RefSeqID = Mid(s1(6), k + 1)
                    End If
                    ' Skips the three-character 'NP_' prefix before Val.
                    xrefs(n).RefSeqIDInt = Val(Mid(xrefs(n).RefSeqID, 4))
                Else
                    xrefs(n).RefSeqID = ""
                    xrefs(n).RefSeqIDInt = 0
                End If

                k = s1(8).IndexOf("HIT")
                If k >= 0 Then
                    v = s1(8).IndexOf(";", k)
                    If v > k Then
                        xrefs(n).HITid = Mid(s1(8), k + 1, v - k)
                    Else
                        xrefs(n).HITid = Mid(s1(8), k + 1)
                    End If
                    xrefs(n).HITidInt = Val(Mid(xrefs(n).HITid, 4))
                Else
                    xrefs(n).HITid = ""
                    xrefs(n).HITidInt = 0
                End If


                k = s1(15).IndexOf("GI:")
                If k >= 0 Then
                    v = s1(15).IndexOf(";", k)
                    If v > k Then
                        ' k+4 is the 1-based position just after 'GI:', and v-k-3 is the number of
                        ' characters between it and ';'. Example: 'GI:12345;' has k=0 and v=8,
                        ' giving Mid(s, 4, 5) = '12345'.
                        xrefs(n).giID = Mid(s1(15), k + 4, v - k - 3)
                    Else
                        xrefs(n).giID = Mid(s1(15), k + 4)
                    End If
                    xrefs(n).giIDInt = Val(xrefs(n).giID)
                Else
                    xrefs(n).giID = ""
                    xrefs(n).giIDInt = 0
                End If

                n = n + 1
            End If
        Next

        ' With no data rows, n is 0, and ReDim Preserve xrefs(-1) leaves an empty array.
        ReDim Preserve xrefs(n - 1)
        Return xrefs
    End Function
#End Region

#Region "read NCBI bacteria gene machine annotation file"

    ''' <summary>
    ''' One gene group: the span and strand from its 'gene' line, the type and coding span from the
    ''' feature lines after it, and qualifier values gathered from the lines that follow.
    ''' </summary>
    Public Structure NCBIbacteriaAnnotationStru
        Dim geneStart As Integer
        Dim geneEnd As Integer
        ''' <summary>
        ''' True when the gene line's location was written as complement(...).
        ''' </summary>
        Dim compliment As Boolean
        Dim geneName As String
        Dim geneLocusTag As String
        Dim geneID As String
        Dim geneType As String 'CDS; rRNA;...
        ''' <summary>
        ''' Filled only when a feature key starting with CDS follows the gene line.
        ''' </summary>
        Dim CDSstart As Integer
        Dim CDSend As Integer
        Dim Product As String
        Dim protein_ID As String
        Dim Note As String
    End Structure

    ''' <summary>
    ''' A span parsed from a location such as '1..3639' or 'complement(12..345)'.
    ''' </summary>
    Public Structure StartEndComplimentStru
        Dim Anfang As Integer
        Dim Ende As Integer
        Dim compliment As Boolean
    End Structure

    '     gene            1..3639
    '        /gene="dnaA"
    '        /locus_tag="EG10235"
    '        /db_xref="GeneID:944742"
    '     CDS             1..3639
    '        /gene="dnaA"
    '        /locus_tag="EG10235"
    '        /codon_start=1
    '        /transl_table=11
    '        /product="chromosomal replication initiator protein"
    '        /protein_id="NP_414755.1"
    '        /db_xref="GI:49175990"
    '        /db_xref="GeneID:944742"
    '        /translation="MSLSLWQQCLARLQDELPATEFSM"

    Public Function NCBIbacteriaAnnotationRead(ByVal fn As String) As NCBIbacteriaAnnotationStru()
        ' Walks a feature table line by line. A line whose key columns read 'gene' starts a new
        ' record at index i. Any other key of three or more characters sets geneType on the
        ' current record, and for CDS also the coding span. Lines with a blank key column are
        ' qualifiers that fill name, locus tag, protein ID, gene ID, product and note. Records
        ' start at index 1, and the array is cut to i at the end.
        Dim reader As New System.IO.FileStream(fn, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        Dim sr As New IO.StreamReader(reader)
        Dim lastline As String
        Dim idx As Integer
        Dim field1 As String
        Dim field2 As String
        Dim s As StartEndComplimentStru
        Dim t As String
        ' Initial capacity; the array doubles whenever i reaches m.
        Dim m As Integer = 10000
        Dim i As Integer

        Dim a(m) As NCBIbacteriaAnnotationStru

        i = 0
        Do Until sr.EndOfStream
            lastline = sr.ReadLine

            '     gene            1..3639
            '                     12345
            '        1234567890

            If lastline.Length > 10 AndAlso lastline.StartsWith("     ") Then
                ' Mid is 1-based: characters 6 to 20 hold the feature key, and everything from
                ' character 22 on holds the location or qualifier.
                field1 = Mid(lastline, 6, 15).Trim
                field2 = Mid(lastline, 22).Trim

                If field1 = "gene" Then
                    i = i + 1

                    ' When i reaches m the bound becomes 2m, so a(i) is always a valid slot and
                    ' one spare slot remains.
                    If i = m Then
                        m = m * 2
                        ReDim Preserve a(m)
                    End If

                    s = ParseStartEndCompliment(field2)
                    a(i).geneStart = s.Anfang
                    a(i).geneEnd = s.Ende
                    a(i).compliment = s.compliment
                Else
                    ' Qualifier lines have blanks in the key columns, so field1 is empty there;
                    ' any key of three or more characters is taken as a feature type.
                    If field1.Length > 2 Then
                        a(i).geneType = field1
                        ' Only a key starting with CDS updates CDSstart and CDSend. A later
                        ' feature line in the same gene group overwrites geneType.
                        If field1.StartsWith("CDS") Then
                            s = ParseStartEndCompliment(field2)
                            a(i).CDSstart = s.Anfang
                            a(i).CDSend = s.Ende
                        End If
                    Else
                        If field2.StartsWith("/gene=") Then
                            a(i).geneName = GetQuoteContent(field2)
                        End If

                        If field2.StartsWith("/locus_tag=") Then
                            a(i).geneLocusTag = GetQuoteContent(field2)
                        End If

                        If field2.StartsWith("/protein_id=") Then
                            a(i).protein_ID = GetQuoteContent(field2)
                        End If

                        ' Keeps the text after the first colon and drops its last character, the
                        ' closing quote, so '/db_xref="GeneID:944742"' yields 944742.
                        If field2.StartsWith("/db_xref=""GeneID:") Then
                            idx = field2.IndexOf(":")
                            t = Mid(field2, idx + 2)
                            a(i).geneID = Mid(t, 1, t.Length - 1)
                        End If

                        ' A product value may wrap over several lines. Continuation lines are read
                        ' and joined with single spaces until one ends with a quote, and that
                        ' quote is dropped.
                        If field2.StartsWith("/product=") Then
                            a(i).Product = GetQuoteContent(field2)
                            If field2.EndsWith("""") = False Then
                                ' Reads straight from the stream, so the outer loop never sees the
                                ' continuation lines.
                                Do Until field2.EndsWith("""")
                                    field2 = sr.ReadLine.Trim
                                    If field2.EndsWith("""") Then
                                        a(i).Product = a(i).Product + " " + Mid(field2, 1, field2.Length - 1)
                                    Else
                                        a(i).Product = a(i).Product + " " + field2
                                    End If
                                Loop
                            End If
                        End If

                        ' Note values wrap and are joined the same way as products.
                        If field2.StartsWith("/note=") Then
                            a(i).Note = GetQuoteContent(field2)
                            If field2.EndsWith("""") = False Then
                                Do Until field2.EndsWith("""")
                                    field2 = sr.ReadLine.Trim
                                    If field2.EndsWith("""") Then
                                        a(i).Note = a(i).Note + " " + Mid(field2, 1, field2.Length - 1)
                                    Else
                                        a(i).Note = a(i).Note + " " + field2
                                    End If
                                Loop
                            End If
                        End If

                    End If
                End If
            End If
        Loop
        sr.Close()
        reader.Close()
        sr.Dispose()
        reader.Dispose()

        ' Keeps records 1..i. Qualifier or feature lines that appear before the first gene line
        ' are written into a(0).
        ReDim Preserve a(i)
        Return a
    End Function


    ''' <summary>
    ''' Removes a leading 'complement(' and splits the rest on '..'. Val stops at the first
    ''' non-digit, so the closing parenthesis is ignored. Example: 'complement(12..345)' gives
    ''' Anfang 12, Ende 345 and compliment True.
    ''' </summary>
    Public Function ParseStartEndCompliment(ByRef s As String) As StartEndComplimentStru
        Dim t As StartEndComplimentStru

        t.compliment = False
        Dim u As String
        Dim v() As String

        If s.StartsWith("complement(") Then
            t.compliment = True
            u = Mid(s, 12)
        Else
            u = s
        End If

        v = Split(u, "..")
        t.Anfang = Val(v(0))
        t.Ende = Val(v(1))

        Return t
    End Function


    ''' <summary>
    ''' Returns the text after the first double quote, minus one trailing quote if present, or ""
    ''' when there is no quote. A value that wraps to the next line therefore comes back without a
    ''' closing quote, and the callers extend it.
    ''' </summary>
    Public Function GetQuoteContent(ByRef s As String) As String
        'from      /locus_tag="EG10235"
        'to        EG10235

        'from       /gene="dnaA"
        'to         dnaA

        Dim i As Integer
        Dim t As String
        i = s.IndexOf("""")


        If i < 0 Then
            Return ""
        Else
            ' i is 0-based, so Mid from i+2 starts just after the quote.
            t = Mid(s, i + 2)
            If t.EndsWith("""") Then
                Return Mid(t, 1, t.Length - 1)
            Else
                Return t
            End If
        End If
    End Function
#End Region

    ''' <summary>
    ''' Reads one FASTQ record from sr, optionally cuts it at the first low-quality base, trims it
    ''' by mode, and applies the length limits. A rejected read comes back with empty name and
    ''' sequence, which callers can test to skip it. Mode 1 removes an adapter piece at the end, 2
    ''' removes trailing A bases, 3 removes leading T bases, and 4 or any other value leaves the
    ''' read unchanged.
    ''' </summary>
    Public Function PrefilterOneRead(ByRef sr As IO.StreamReader, ByVal minLen As Integer, ByVal maxLen As Integer, ByVal maxLenToggle As Boolean, ByVal mode As Integer, ByRef AdapterBytes As Byte(), ByVal PhredBase As Byte, ByVal minQual As Byte, ByVal QualityCtrl As Boolean) As FASTAstru
        Dim i, k, n As Integer
        Dim s As FASTAstru
        Dim t1 As FASTAstru
        Dim t2 As String
        Dim t3 As String
        Dim Bytes() As Byte
        Dim qual As Byte()

        s.FASTAname = ""
        s.FASTAseq = ""

        t1 = ReadOneFASTQ(sr)
        t2 = t1.FASTAseq
        t3 = t1.FASTQquality
        n = t2.Length
        ' Bytes is upper-cased, so the A and T tests below also match lower-case input. t2 keeps
        ' its case unless the quality cut rebuilds it from Bytes.
        Bytes = Text.Encoding.ASCII.GetBytes(t2.ToUpper)
        qual = Text.Encoding.ASCII.GetBytes(t3)
        k = AdapterBytes.GetUpperBound(0) + 1

        ' minQual is compared with raw quality bytes, so it must carry the same ASCII offset as
        ' the file's quality characters; for example, Q20 at offset 33 is passed as 53.
        If QualityCtrl = True Then
            For i = 0 To n - 1
                ' i ends at the first base below minQual, or at n when none is, so i is the kept
                ' length. Example: if bases 0 to 9 pass and base 10 fails, i is 10.
                If qual(i) < minQual Then Exit For
            Next

            ' A read whose good prefix is shorter than minLen is rejected before any trimming.
            If i < minLen Then Return s

            ' Bytes and qual are rebuilt from the cut strings, so the modes below index only the
            ' kept part.
            t2 = Text.Encoding.ASCII.GetString(Bytes, 0, i)
            Bytes = Text.Encoding.ASCII.GetBytes(t2)
            t3 = Text.Encoding.ASCII.GetString(qual, 0, i)
            qual = Text.Encoding.ASCII.GetBytes(t3)
            n = t2.Length
        End If


        Select Case mode
            Case 1 'trim off linker
                ' Leading pieces of AdapterBytes are tested against the end of t2, longest first
                ' from the bound that ZMath.Less gives for n-1 and k. The first piece found is cut
                ' from both sequence and quality. Example: read 'TTTTAG' with adapter 'AGTC' fails
                ' on 'AGTC' and 'AGT', matches 'AG' with i=2, and passes n-i = 4 as the length to
                ' VBLeft.
                For i = ZMath.Less(n - 1, k) To 1 Step -1
                    If t2.EndsWith(Text.Encoding.ASCII.GetString(AdapterBytes, 0, i)) Then
                        t2 = VBLeft(t2, n - i)
                        t3 = VBLeft(t3, n - i)
                        Exit For
                    End If
                Next

            Case 2 'trim off polyA
                ' Scans back from the end while bases are A, so i stops at the last non-A base and
                ' i+1 is the length kept. Example: 'CGTAAA' stops at i=2, giving length 3.
                For i = n - 1 To 0 Step -1
                    If Bytes(i) <> Asc("A") Then Exit For
                Next
                t2 = VBLeft(t2, i + 1)
                t3 = VBLeft(t3, i + 1)


            Case 3 'trim off leading T run
                ' i stops at the first non-T base, and Mid from i+1 keeps the rest. Example:
                ' 'TTGCA' gives i=2 and 'GCA'. An all-T read gives i=n and an empty string, which
                ' any minLen above 0 rejects.
                For i = 0 To n - 1
                    If Bytes(i) <> Asc("T") Then Exit For
                Next

                t2 = Mid(t2, i + 1)
                t3 = Mid(t3, i + 1)

            Case 4  'leave as it is
        End Select


        ' The length check uses the trimmed string, so trimming can still reject a read that
        ' passed the quality cut.
        n = t2.Length
        If n < minLen Then Return s

        ' When maxLenToggle is set, longer reads are cut to maxLen instead of being rejected.
        If maxLenToggle Then
            If n > maxLen Then
                t2 = Mid(t2, 1, maxLen)
                t3 = Mid(t3, 1, maxLen)
                n = maxLen
            End If
        End If

        s.FASTAname = t1.FASTAname
        s.FASTAseq = t2
        s.FASTQquality = t3

        Return s
    End Function

#Region " translation between nt letters and IDs"

    ''' <summary>
    ''' Upper-casing first means lower-case bases are kept; the result can still contain both T and
    ''' U.
    ''' </summary>
    Public Function MakeItRAW_DNA(ByVal t As String) As String
        'transfer all cluster letters into upper case letter
        'remove all characters except ACGTU
        t = t.ToUpper
        Return MakeItRAW_KeepOnly(t, "ATGCU")
    End Function

    ''' <summary>
    ''' Two passes: the first counts letters to size the byte buffer exactly, and the second copies
    ''' them. Char.IsLetter also accepts non-ASCII letters, so only ASCII input comes back
    ''' unchanged.
    ''' </summary>
    Public Function MakeItRAW_letter(ByVal t As String) As String
        'remove all characters which are not letters
        Dim i As Integer
        Dim CharCount As Integer = 0
        Dim a As Byte()

        For i = 0 To t.Length - 1
            If Char.IsLetter(t(i)) Then
                CharCount = CharCount + 1
            End If
        Next

        ' Input with no letters gives ReDim a(-1), an empty array, and the result is "".
        ReDim a(CharCount - 1)

        CharCount = -1

        For i = 0 To t.Length - 1
            If Char.IsLetter(t(i)) Then
                CharCount = CharCount + 1
                a(CharCount) = Asc(t(i))
            End If
        Next
        Return System.Text.ASCIIEncoding.ASCII.GetString(a)
    End Function

    ''' <summary>
    ''' Same two-pass copy as MakeItRAW_letter, but a character is kept when Allowlist contains it.
    ''' The test is case-sensitive, which is why MakeItRAW_DNA upper-cases first.
    ''' </summary>
    Public Function MakeItRAW_KeepOnly(ByVal t As String, ByVal Allowlist As String) As String
        'remove all characters which is not included in Allowlist
        Dim i As Integer
        Dim CharCount As Integer = 0
        Dim a As Byte()

        For i = 0 To t.Length - 1
            If Allowlist.Contains(t(i)) Then
                CharCount = CharCount + 1
            End If
        Next

        ReDim a(CharCount - 1)

        CharCount = -1

        For i = 0 To t.Length - 1
            If Allowlist.Contains(t(i)) Then
                CharCount = CharCount + 1
                a(CharCount) = Asc(t(i))
            End If
        Next
        Return System.Text.ASCIIEncoding.ASCII.GetString(a)

    End Function

    ''' <summary>
    ''' Upper-cases before replacing so that a lower-case 't' also becomes 'U'.
    ''' </summary>
    Public Function DNA2RNA(ByVal dna As String) As String
        Return dna.ToUpper.Replace("T", "U")
    End Function

    ''' <summary>
    ''' Upper-cases before replacing so that a lower-case 'u' also becomes 'T'.
    ''' </summary>
    Public Function RNA2DNA(ByVal rna As String) As String
        Return rna.ToUpper.Replace("U", "T")
    End Function

    ''' <summary>
    ''' This overload recognizes only upper-case letters and returns -1 for lower case, unlike the
    ''' Integer and Byte overloads.
    ''' </summary>
    Public Function nt2ID(ByRef n As Char) As Integer
        Select Case n
            Case "T"c, "U"c : Return 0
            Case "C"c : Return 1
            Case "A"c : Return 2
            Case "G"c : Return 3
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>
    ''' Takes a character code. -1 marks anything that is not one of the eight base letters.
    ''' </summary>
    Public Function nt2ID(ByRef n As Integer) As Integer
        Select Case n
            Case Asc("t"), Asc("u"), Asc("T"), Asc("U") : Return 0
            Case Asc("c"), Asc("C") : Return 1
            Case Asc("a"), Asc("A") : Return 2
            Case Asc("g"), Asc("G") : Return 3
            Case Else : Return -1
        End Select
    End Function

    Public Function nt2ID(ByRef n As Byte) As Integer
        Select Case n
            Case Asc("t"), Asc("u"), Asc("T"), Asc("U") : Return 0
            Case Asc("c"), Asc("C") : Return 1
            Case Asc("a"), Asc("A") : Return 2
            Case Asc("g"), Asc("G") : Return 3
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>
    ''' Reads the string as a base-4 number, first character most significant, with T/U=0, C=1, A=2,
    ''' G=3. An unknown character counts as 0 instead of failing. Example: 'CAG' gives 1*16 + 2*4 +
    ''' 3 = 27. An empty string gives 0, the same as 'T'.
    ''' </summary>
    Public Function nt2ID(ByRef n As String) As Integer
        If n.Length = 0 Then Return 0
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(n)
        Dim m, i As Integer
        Dim v As Integer = 0

        For i = 0 To n.Length - 1

            Select Case bytes(i)
                Case Asc("T"), Asc("t"), Asc("U"), Asc("u") : m = 0
                Case Asc("C"), Asc("c") : m = 1
                Case Asc("A"), Asc("a") : m = 2
                Case Asc("G"), Asc("g") : m = 3
                Case Else : m = 0
            End Select


            ' 4 ^ k is a Double, and the sum is converted back to Integer on assignment. Strings
            ' of up to fifteen letters always fit; longer ones can exceed the Integer range.
            v = v + m * 4 ^ (n.Length - 1 - i)
        Next

        Return v
    End Function

    ''' <summary>
    ''' Inverse of nt2ID for one base. Out-of-range IDs, including -1, become 'N'.
    ''' </summary>
    Public Function ID2ntByte(ByRef n As Integer) As Byte
        Select Case n
            Case 0 : Return Asc("T")
            Case 1 : Return Asc("C")
            Case 2 : Return Asc("A")
            Case 3 : Return Asc("G")
            Case Else : Return Asc("N")
        End Select
    End Function

    Public Function ID2ntChar(ByRef n As Integer) As Char
        Select Case n
            Case 0 : Return "T"c
            Case 1 : Return "C"c
            Case 2 : Return "A"c
            Case 3 : Return "G"c
            Case Else : Return "N"c
        End Select
    End Function

    ''' <summary>
    ''' Uses only the first three characters, in the same order as codonID_letter. Input shorter
    ''' than three returns 0, the ID of TTT. A character other than T, U, C, A or G leaves its slot
    ''' at 0, so it also reads as T. Because c is ByRef, the caller's variable is replaced by its
    ''' upper-case form.
    ''' </summary>
    Public Function Codon2ID(ByRef c As String) As Integer
        If c.Length < 3 Then Return 0

        Dim i As Integer
        Dim v(3) As Integer
        c = c.ToUpper

        For i = 0 To 2
            Select Case c(i)
                Case "T"c, "U"c : v(i) = 0
                Case "C"c : v(i) = 1
                Case "A"c : v(i) = 2
                Case "G"c : v(i) = 3
            End Select
        Next

        ' Example: 'atg' becomes 'ATG' and gives 2*16 + 0*4 + 3 = 35, which ID2Codon maps back to
        ' 'ATG'.
        Return v(0) * 4 * 4 + v(1) * 4 + v(2)
    End Function

    ''' <summary>
    ''' Returns 'xxx' for IDs outside 0..63. Within range, it returns Nothing if BioinfoStartUp has
    ''' not run.
    ''' </summary>
    Public Function ID2Codon(ByRef d As Integer) As String
        If d < 0 Or d > 63 Then Return "xxx"
        Return codonID_letter(d)
    End Function

    ''' <summary>
    ''' Translates in frame from the first character, one letter per complete codon; one or two
    ''' bases left over at the end are ignored. Slots 1..3 of ntID hold the current codon, and the
    ''' table index uses the same T, C, A, G base-4 order as Codon2ID.
    ''' </summary>
    Public Function Translate(ByVal dna As String) As String
        Dim n3 As Integer

        ' Holds 64 characters indexed by codon ID, three of them '-'.
        Dim codons As String = "FFLLSSSSYY--CC-WLLLLPPPPHHQQRRRRIIIMTTTTNNKKSSRRVVVVAAAADDEEGGGG"
        Dim AAs As String
        Dim nt As Short
        Dim ntID(3) As Short

        nt = 0
        AAs = ""

        For n3 = 0 To dna.Length - 1
            nt = nt + 1
            ' A character other than t, u, c, a or g leaves the slot's previous value, so it
            ' repeats the base at the same position of the previous codon, or acts as T in the
            ' first codon.
            Select Case LCase(dna.Chars(n3))
                Case "t"c, "u"c : ntID(nt) = 0
                Case "c"c : ntID(nt) = 1
                Case "a"c : ntID(nt) = 2
                Case "g"c : ntID(nt) = 3
            End Select

            If nt = 3 Then
                ' Example: 'ATG' gives slots 2, 0 and 3, so the index is 35.
                AAs = AAs & codons.Chars(ntID(1) * 4 * 4 + ntID(2) * 4 + ntID(3))
                nt = 0
            End If

        Next

        Return AAs
    End Function

    ''' <summary>
    ''' Reverses and complements after upper-casing, so letters come out upper case. U is
    ''' complemented to A, and A always becomes T, so RNA input comes out in DNA letters. Other
    ''' characters, such as N, keep their place in the reversed order.
    ''' </summary>
    Public Function ReverseCompliment(ByRef dna As String) As String
        Dim i As Integer
        Dim SeqLen As Integer = dna.Length
        Dim revComp As Byte()
        Dim RevC_A As Byte
        Dim RevC_T As Byte
        Dim RevC_G As Byte
        Dim RevC_C As Byte
        Dim RevC_U As Byte
        Dim DNA_Bytes As Byte()

        ReDim revComp(SeqLen - 1)
        RevC_A = Asc("A")
        RevC_T = Asc("T")
        RevC_U = Asc("U")
        RevC_G = Asc("G")
        RevC_C = Asc("C")
        ' dna is ByRef, so this also upper-cases the caller's string.
        dna = dna.ToUpper

        DNA_Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(dna)

        For i = SeqLen - 1 To 0 Step -1
            Select Case DNA_Bytes(i)
                ' Position i lands at SeqLen-1-i. Example: for 'AACG' (length 4), the G at i=3
                ' goes to index 0 as C, giving 'CGTT'.
                Case RevC_A : revComp(SeqLen - 1 - i) = RevC_T
                Case RevC_T, RevC_U : revComp(SeqLen - 1 - i) = RevC_A
                Case RevC_G : revComp(SeqLen - 1 - i) = RevC_C
                Case RevC_C : revComp(SeqLen - 1 - i) = RevC_G
                Case Else : revComp(SeqLen - 1 - i) = DNA_Bytes(i)
            End Select
        Next

        Return System.Text.ASCIIEncoding.ASCII.GetString(revComp)
    End Function

    ''' <summary>
    ''' Only upper-case A, C, G, T and U are complemented here, and the input is not upper-cased;
    ''' any other byte is copied unchanged to the mirrored position.
    ''' </summary>
    Public Function ReverseCompliment(ByRef dna As Byte()) As Byte()
        Dim i, m As Integer
        Dim revComp As Byte()
        Dim RevC_A As Byte
        Dim RevC_T As Byte
        Dim RevC_G As Byte
        Dim RevC_C As Byte

        ' m is the last index, so element i moves to m-i. An empty array gives m = -1 and an empty
        ' result.
        m = dna.GetUpperBound(0)
        ReDim revComp(m)
        RevC_A = Asc("A")
        RevC_T = Asc("T")
        RevC_G = Asc("G")
        RevC_C = Asc("C")


        For i = m To 0 Step -1
            Select Case dna(i)
                Case Asc("A") : revComp(m - i) = RevC_T
                Case Asc("T"), Asc("U") : revComp(m - i) = RevC_A
                Case Asc("G") : revComp(m - i) = RevC_C
                Case Asc("C") : revComp(m - i) = RevC_G
                Case Else : revComp(m - i) = dna(i)
            End Select
        Next

        Return revComp
    End Function

    ''' <summary>
    ''' Splits the sequence into consecutive codons from the first base and returns their IDs; bases
    ''' after the last full codon are dropped. Int(len/3) is the floor, so 10 bases give 3 codons,
    ''' and fewer than 3 bases give an empty array.
    ''' </summary>
    Public Function Seq2Codons(ByVal dna As String) As Integer()
        Dim i, j As Integer
        Dim d As String
        Dim n As Integer
        Dim v() As Integer

        dna = dna.ToUpper
        n = Int(dna.Length / 3)
        ReDim v(n - 1)

        For i = 0 To n - 1
            d = ""
            For j = i * 3 To i * 3 + 2
                d = d + dna(j)
            Next
            v(i) = Codon2ID(d)
        Next

        Return v
    End Function

    ''' <summary>
    ''' Counts each codon ID 0..63 in reading frame 1. Input shorter than three bases gives all-zero
    ''' counts.
    ''' </summary>
    Public Function CodonUsage(ByVal dna As String) As Integer()
        Dim cu(63) As Integer
        Dim codons As Integer()
        Dim i As Integer

        codons = Seq2Codons(dna)

        For i = 0 To codons.GetUpperBound(0)
            cu(codons(i)) = cu(codons(i)) + 1
        Next

        Return cu
    End Function

    ''' <summary>
    ''' Divides each codon's count by the summed counts of all codons that share its letter in the
    ''' table, so each letter group sums to 1. Example: if the two 'F' codons have counts 3 and 1,
    ''' they get 0.75 and 0.25. A group whose counts are all zero gives 0/0, which for Single is
    ''' NaN, not an exception.
    ''' </summary>
    Public Function RSCUfromCodonUsage(ByVal cu As Single()) As Single()
        Dim rscu() As Single
        Dim aminoacid As Char
        Dim codon_aminoacid As String = "FFLLSSSSYY--CC-WLLLLPPPPHHQQRRRRIIIMTTTTNNKKSSRRVVVVAAAADDEEGGGG"
        Dim i, j As Integer
        Dim s As Single

        ReDim rscu(63)

        For i = 0 To 63
            aminoacid = codon_aminoacid.Chars(i)
            s = 0
            For j = 0 To 63
                If codon_aminoacid.Chars(j) = aminoacid Then
                    s = s + cu(j)
                End If
            Next

            rscu(i) = cu(i) / s
        Next
        Return rscu
    End Function
#End Region

#Region "trim off the sequence tail after N"
    ''' <summary>
    ''' Cuts the sequence before the first upper-case 'N'. 'ACGNTT' gives 'ACG', a leading N gives
    ''' "", and no N returns the input unchanged. Lower-case 'n' is not matched.
    ''' </summary>
    Public Function TrimTillN(ByVal seq As String) As String
        If seq.Length > 0 Then
            Dim i As Integer = seq.IndexOf("N")
            If i > 0 Then
                Return Left(seq, i)
            ElseIf i < 0 Then
                Return seq
            Else
                Return ""
            End If
        Else
            Return ""
        End If
    End Function

#End Region

#Region "Pairwise alignment"

    ''' <summary>
    ''' Gap-free alignment: slides the shorter sequence along the longer one and keeps the offset
    ''' with the fewest case-insensitive mismatches, the earliest one on ties. If seq1 is shorter,
    ''' the two are swapped for the search and swapped back at the end, so the result's seq1 and
    ''' seq2 still belong to the inputs. score is the fraction of matching positions over the
    ''' shorter length.
    ''' </summary>
    Public Function FastPairwiseAlignment(ByVal seq1 As String, ByVal seq2 As String) As Bioinfo.AlignmentResultStru
        'align seq2 to seq1
        'output alignment of seq1 and seq2

        Dim bestmm As Integer
        Dim tempmm As Integer
        Dim tempseq As String
        Dim i, j As Integer
        Dim len1, len2 As Integer
        Dim start As Integer
        Dim Str As String
        Dim align As AlignmentResultStru
        Dim revFlag As Boolean = False

        'flip seq1 and seq2 if seq1 is shorter
        len1 = seq1.Length
        len2 = seq2.Length
        If len1 < len2 Then
            revFlag = True
            tempseq = seq1
            seq1 = seq2
            seq2 = tempseq
            len1 = seq1.Length
            len2 = seq2.Length
        End If

        'find the best offset
        bestmm = len1
        ' offset+1 placements are tried. Example: lengths 10 and 4 give starts 0..6.
        Dim offset = len1 - len2
        For i = 0 To offset
            tempmm = 0
            For j = 0 To len2 - 1
                If UCase(seq1(i + j)) <> UCase(seq2(j)) Then tempmm = tempmm + 1
            Next

            If tempmm < bestmm Then
                bestmm = tempmm
                start = i
            End If
        Next

        'construct 3 alignment strings and assign values
        align.seq1 = seq1

        'Str is the leading blanks that bring the aligned seq2 to its offset in seq1
        Str = ""
        If start > 0 Then
            For i = 0 To start - 1
                Str = Str + " "
            Next
        End If

        align.seq2 = Str + seq2
        ' aligns starts with the same blanks, so its markers sit under the aligned columns: '|'
        ' for a match and a blank for a mismatch.
        align.aligns = Str

        align.match = 0
        align.mismatch = 0
        For i = 0 To len2 - 1
            If UCase(seq1(i + start)) = UCase(seq2(i)) Then
                align.match = align.match + 1
                align.aligns = align.aligns + "|"
            Else
                align.mismatch = align.mismatch + 1
                align.aligns = align.aligns + " "
            End If
        Next


        align.gap = 0
        ' Example: 18 matches over a 20-letter shorter sequence give 0.9. An empty shorter
        ' sequence gives 0/0, which is NaN.
        align.score = align.match / len2

        'flip back
        If revFlag = True Then
            Str = align.seq1
            align.seq1 = align.seq2
            align.seq2 = Str
        End If

        Return align
    End Function

    ''' <summary>
    ''' Gap-free search on byte arrays; seq1 must be no longer than seq2, and len1 and len2 hold
    ''' upper bounds, not lengths. Each placement of seq1 inside seq2 is scored, with 'X' on either
    ''' side counting as a match, and the first placement with the most matches wins. score is
    ''' 2*match minus mismatch. In SimpleMode, only the counts and score are filled.
    ''' </summary>
    Public Function FastPairwiseAlignment2(ByVal seq1 As Byte(), ByVal seq2 As Byte(), Optional ByVal SimpleMode As Boolean = False) As Bioinfo.AlignmentResultStru
        'align seq2 to seq1
        'output alignment of seq1 and seq2

        Dim len1, len2 As Integer
        len1 = seq1.GetUpperBound(0)
        len2 = seq2.GetUpperBound(0)

        Dim MatchCount() As Integer
        Dim i, p, RefPos As Integer
        Dim mismatchCount() As Integer
        ' One slot per placement. Example: lengths 5 and 8 (bounds 4 and 7) give RefPos 0..3, four
        ' placements.
        ReDim mismatchCount(len2 - len1)
        ReDim MatchCount(len2 - len1)
        Dim maxMatch As Integer
        Dim maxMatchRefPos As Integer
        Dim Loci As Integer
        Dim temp1 As Byte()
        Dim temp2 As Byte()
        Dim align As AlignmentResultStru

        For RefPos = 0 To len2 - len1
            mismatchCount(RefPos) = 0
            MatchCount(RefPos) = 0

            For p = 0 To len1
                If seq1(p) = seq2(p + RefPos) Then
                    MatchCount(RefPos) = MatchCount(RefPos) + 1
                ElseIf seq1(p) = Asc("X") Or seq2(p + RefPos) = Asc("X") Then
                    MatchCount(RefPos) = MatchCount(RefPos) + 1
                Else
                    mismatchCount(RefPos) = mismatchCount(RefPos) + 1
                End If

            Next
        Next

        maxMatch = -1
        For RefPos = 0 To len2 - len1
            ' Strict comparison keeps the leftmost placement among ties.
            If maxMatch < MatchCount(RefPos) Then
                maxMatch = MatchCount(RefPos)
                maxMatchRefPos = RefPos
            End If
        Next

        ' Both display rows are as long as seq2, with seq1 and its markers written at the chosen
        ' offset and blanks (32) elsewhere.
        ReDim temp1(len2)
        ReDim temp2(len2)

        If SimpleMode = False Then

            'pad seq1 with blanks before and after its offset in seq2
            If maxMatchRefPos > 0 Then
                For i = 0 To maxMatchRefPos - 1
                    temp1(i) = 32
                    temp2(i) = 32
                Next
            End If

            If len2 > maxMatchRefPos + len1 - 1 Then
                For i = maxMatchRefPos + len1 To len2
                    temp1(i) = 32
                    temp2(i) = 32
                Next
            End If


            For i = 0 To len1
                Loci = maxMatchRefPos + i
                temp1(Loci) = seq1(i)
                If seq1(i) = seq2(Loci) Then
                    temp2(Loci) = Asc("|")
                ElseIf seq1(i) = Asc("X") Or seq2(Loci) = Asc("X") Then
                    temp2(Loci) = Asc("!")
                Else
                    temp2(Loci) = Asc(".")
                End If
            Next

            align.seq1 = System.Text.ASCIIEncoding.ASCII.GetString(temp1)
            align.seq2 = System.Text.ASCIIEncoding.ASCII.GetString(seq2)
            align.aligns = System.Text.ASCIIEncoding.ASCII.GetString(temp2)
        End If

        align.gap = 0
        align.match = MatchCount(maxMatchRefPos)
        align.mismatch = mismatchCount(maxMatchRefPos)

        align.score = MatchCount(maxMatchRefPos) * 2 - mismatchCount(maxMatchRefPos)

        Return align
    End Function

    ''' <summary>
    ''' Counts byte differences position by position over the shorter length, case-sensitive and
    ''' without shifting. Once the count passes mmMax it returns mmMax+1 at once, so callers learn
    ''' only that the limit was exceeded. Extra length in the longer string is not counted.
    ''' </summary>
    Public Function DirectMMcount(ByRef s1 As String, ByRef s2 As String, ByRef mmMax As Integer) As Integer
        Dim bytes1 As Byte()
        Dim bytes2 As Byte()
        Dim i As Integer
        Dim len1 As Integer = s1.Length
        Dim len2 As Integer = s2.Length
        Dim m As Integer
        Dim mmCount As Integer

        If len1 < len2 Then
            m = len1
        Else
            m = len2
        End If

        bytes1 = Text.ASCIIEncoding.ASCII.GetBytes(s1)
        bytes2 = Text.ASCIIEncoding.ASCII.GetBytes(s2)
        mmCount = 0

        For i = 0 To m - 1
            If bytes1(i) <> bytes2(i) Then
                mmCount = mmCount + 1
                If mmCount > mmMax Then Return mmCount
            End If
        Next

        Return mmCount

    End Function


    'simplified from Smith-Waterman algorithm
    Public Function FastPairwiseAlignment_FASTQ_FASTA(ByVal seq1 As String, ByVal qual1 As String, ByVal seq2 As String) As Bioinfo.AlignmentResultStru
        'sequence1: contig or reference, could have gaps
        'sequence2: read/shotgun, no gaps

        Dim fm(seq1.Length, seq2.Length) As Integer
        ' Ungapped local alignment of the read seq2 against seq1, with seq1's quality carried
        ' along. fm(i, j) extends only the diagonal: +2 for an identical pair or an 'X', -2
        ' otherwise with a floor of 0. Each cell therefore holds the score of the best run ending
        ' at seq1(i-1) and seq2(j-1). The traceback walks back from the best cell until it reaches
        ' 0, and both sequences' flanks are then restored with blank padding so the rows line up.
        Dim match As Integer = 2
        Dim aligns As Byte()
        Dim align1 As Byte()
        Dim align2 As Byte()
        Dim alignQ1 As Byte()
        Dim phred As Byte()
        Dim besti As Integer
        Dim bestj As Integer
        Dim bestScore As Integer
        Dim seq1Bytes() As Byte
        Dim seq2Bytes() As Byte
        Dim lastColumnStartI, lastColumnStartJ As Integer
        Dim align As AlignmentResultStru
        Dim mismatch As Integer
        Dim i, j As Integer
        Dim s1s As String
        Dim s2s As String
        Dim alignsString As String
        Dim s1sq As String
        Dim cou As Integer
        Dim n1 As Integer
        Dim n2 As Integer

        n1 = seq1.Length
        n2 = seq2.Length

        seq1Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(seq1)
        seq2Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(seq2)
        phred = Text.Encoding.ASCII.GetBytes(qual1)

        For i = 1 To seq1.Length
            For j = 1 To seq2.Length
                ' Row and column 0 stay 0, which lets a run start anywhere.
                If seq1Bytes(i - 1) = seq2Bytes(j - 1) Then
                    fm(i, j) = fm(i - 1, j - 1) + match
                ElseIf seq1Bytes(i - 1) = Asc("X") Or seq2Bytes(j - 1) = Asc("X") Then
                    fm(i, j) = fm(i - 1, j - 1) + match
                Else
                    fm(i, j) = fm(i - 1, j - 1) - match
                    If fm(i, j) < 0 Then fm(i, j) = 0
                End If
            Next
        Next

        ReDim align1(n1 + n2)
        ReDim align2(n1 + n2)
        ReDim alignQ1(n1 + n2)

        bestScore = 0

        For i = 1 To seq1.Length
            For j = 1 To seq2.Length
                ' Strict '<' keeps the first best cell in scan order: the smallest i, then the
                ' smallest j.
                If bestScore < fm(i, j) Then
                    bestScore = fm(i, j)
                    besti = i
                    bestj = j
                End If
            Next
        Next

        i = besti
        j = bestj

        cou = 0

        ' Collected letters are in reverse order and are reversed below. Example: best cell (7,5)
        ' with fm(4,2)=0 collects three pairs, seq1 indexes 6..4 and seq2 indexes 4..2, and ends
        ' at i=4, j=2.
        While fm(i, j) > 0
            i = i - 1
            j = j - 1
            align1(cou) = seq1Bytes(i)
            align2(cou) = seq2Bytes(j)
            ' phred(i) pairs each seq1 base with its own quality character, so qual1 must be at
            ' least as long as seq1.
            alignQ1(cou) = phred(i)
            cou = cou + 1
        End While

        ' i and j now count the seq1 and seq2 letters that lie before the aligned block.
        lastColumnStartI = i
        lastColumnStartJ = j

        ReDim Preserve align1(cou - 1)
        ReDim Preserve align2(cou - 1)
        ReDim Preserve alignQ1(cou - 1)

        align1 = ReverseByteArray(align1)
        align2 = ReverseByteArray(align2)
        alignQ1 = ReverseByteArray(alignQ1)

        mismatch = 0
        match = 0
        aligns = New Byte(cou - 1) {}

        For i = 0 To cou - 1
            If align1(i) = align2(i) Then
                match = match + 1
                aligns(i) = Asc("|")
            ElseIf align1(i) = Asc("X") Or align2(i) = Asc("X") Then
                match = match + 1
                aligns(i) = Asc("!")
            Else
                mismatch = mismatch + 1
                aligns(i) = Asc(".")
            End If
        Next

        s1s = System.Text.ASCIIEncoding.ASCII.GetString(align1)
        s2s = System.Text.ASCIIEncoding.ASCII.GetString(align2)
        s1sq = System.Text.ASCIIEncoding.ASCII.GetString(alignQ1)
        alignsString = System.Text.ASCIIEncoding.ASCII.GetString(aligns)

        If lastColumnStartJ > 0 Then
            s2s = VBLeft(seq2, lastColumnStartJ) + s2s
        End If

        If lastColumnStartI > 0 Then
            s1s = VBLeft(seq1, lastColumnStartI) + s1s
            s1sq = VBstring(" "c, lastColumnStartI) + s1sq
        End If

        ' The sequence with the shorter lead gets leading blanks so both aligned blocks start in
        ' the same column. Example: 5 seq1 letters and 2 seq2 letters before the block give seq2
        ' three blanks.
        If lastColumnStartI > lastColumnStartJ Then
            s2s = VBstring(" "c, lastColumnStartI - lastColumnStartJ) + s2s
        End If

        If lastColumnStartI < lastColumnStartJ Then
            s1s = VBstring(" "c, lastColumnStartJ - lastColumnStartI) + s1s
            s1sq = VBstring(" "c, lastColumnStartJ - lastColumnStartI) + s1sq
        End If

        ' aligns is left-padded to seq1's current width, so its first marker falls under the first
        ' aligned column.
        If alignsString.Length < s1s.Length Then alignsString = VBstring(" "c, s1s.Length - alignsString.Length) + alignsString

        ' bestj and besti mark where the block ends, so n2-bestj and n1-besti letters follow it
        ' and are appended.
        If bestj < n2 Then s2s = s2s + VBRight(seq2, n2 - bestj)

        If besti < n1 Then
            s1s = s1s + VBRight(seq1, n1 - besti)
            s1sq = s1sq + VBstring(" "c, n1 - besti)
        End If

        ' The last padding steps make seq1, seq2, qual1 and aligns equally long.
        If s1s.Length > s2s.Length Then
            s2s = s2s + VBstring(" "c, s1s.Length - s2s.Length)
        End If

        If s1s.Length < s2s.Length Then
            s1sq = s1sq + VBstring(" "c, s2s.Length - s1s.Length)
            s1s = s1s + VBstring(" "c, s2s.Length - s1s.Length)
        End If

        If alignsString.Length < s1s.Length Then
            alignsString = alignsString + VBstring(" "c, s1s.Length - alignsString.Length)
        End If

        align.aligns = alignsString
        align.match = match
        align.mismatch = mismatch
        align.seq1 = s1s
        align.qual1 = s1sq
        align.seq2 = s2s
        ' score is the best run value, +2 per matching column and -2 per mismatch; alignLength is
        ' the number of columns in the block.
        align.score = bestScore
        align.alignLength = cou
        Return align

    End Function


    'based on Smith-Waterman algorithm
    Public Function FastPairwiseAlignment_FASTQ(ByVal seq1 As String, ByVal qual1 As String, ByVal seq2 As String, ByVal qual2 As String) As Bioinfo.AlignmentResultStru
        'sequence1: contig or reference, could have gaps
        'sequence2: read/shotgun, no gaps

        Dim blankstring As String
        ' Same ungapped diagonal scoring and traceback as FastPairwiseAlignment_FASTQ_FASTA, but
        ' with a quality string for each sequence. qual2 follows seq2 through the traceback and
        ' every padding step, so the result carries both qualities under their letters.
        Dim fm(seq1.Length, seq2.Length) As Integer
        Dim match As Integer = 2
        Dim aligns As Byte()
        Dim align1 As Byte()
        Dim align2 As Byte()
        Dim alignQ1 As Byte()
        Dim alignQ2 As Byte()
        Dim phred As Byte()
        Dim phred2 As Byte()
        Dim bestScore As Integer
        Dim seq1Bytes() As Byte
        Dim seq2Bytes() As Byte
        Dim lastColumnStartI, lastColumnStartJ As Integer
        Dim align As AlignmentResultStru
        Dim mismatch As Integer
        Dim i, j As Integer
        Dim s1s As String
        Dim s2s, s2sq, s1sq As String
        Dim alignsString As String
        Dim cou As Integer
        Dim n1 As Integer
        Dim n2 As Integer

        n1 = seq1.Length
        n2 = seq2.Length

        seq1Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(seq1)
        seq2Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(seq2)

        phred = Text.Encoding.ASCII.GetBytes(qual1)
        phred2 = Text.Encoding.ASCII.GetBytes(qual2)

        For i = 1 To seq1.Length
            For j = 1 To seq2.Length
                If seq1Bytes(i - 1) = seq2Bytes(j - 1) Then
                    fm(i, j) = fm(i - 1, j - 1) + match
                ElseIf seq1Bytes(i - 1) = Asc("X") Or seq2Bytes(j - 1) = Asc("X") Then
                    fm(i, j) = fm(i - 1, j - 1) + match
                Else
                    fm(i, j) = fm(i - 1, j - 1) - match
                    If fm(i, j) < 0 Then fm(i, j) = 0
                End If
            Next
        Next

        ReDim align1(n1 + n2)
        ReDim align2(n1 + n2)
        ReDim alignQ1(n1 + n2)
        ReDim alignQ2(n1 + n2)


        bestScore = 0

        Dim besti As Integer
        Dim bestj As Integer

        For i = 1 To seq1.Length
            For j = 1 To seq2.Length
                If bestScore < fm(i, j) Then
                    bestScore = fm(i, j)
                    besti = i
                    bestj = j
                End If
            Next
        Next


        i = besti
        j = bestj

        cou = 0

        While fm(i, j) > 0
            i = i - 1
            j = j - 1
            align1(cou) = seq1Bytes(i)
            align2(cou) = seq2Bytes(j)
            alignQ1(cou) = phred(i)
            ' phred2 is indexed by seq2 positions, so qual2 must be at least as long as seq2.
            alignQ2(cou) = phred2(j)
            cou = cou + 1
        End While

        lastColumnStartI = i
        lastColumnStartJ = j


        ReDim Preserve align1(cou - 1)
        ReDim Preserve align2(cou - 1)
        ReDim Preserve alignQ1(cou - 1)
        ReDim Preserve alignQ2(cou - 1)
        align1 = ReverseByteArray(align1)
        align2 = ReverseByteArray(align2)
        alignQ1 = ReverseByteArray(alignQ1)
        alignQ2 = ReverseByteArray(alignQ2)
        match = 0
        mismatch = 0
        aligns = New Byte(cou - 1) {}

        For i = 0 To cou - 1
            If align1(i) = align2(i) Then
                match = match + 1
                aligns(i) = Asc("|")
            ElseIf align1(i) = Asc("X") Or align2(i) = Asc("X") Then
                match = match + 1
                aligns(i) = Asc("!")
            Else
                mismatch = mismatch + 1
                aligns(i) = Asc(".")
            End If
        Next

        s1s = System.Text.ASCIIEncoding.ASCII.GetString(align1)
        s2s = System.Text.ASCIIEncoding.ASCII.GetString(align2)
        s1sq = System.Text.ASCIIEncoding.ASCII.GetString(alignQ1)
        s2sq = System.Text.ASCIIEncoding.ASCII.GetString(alignQ2)
        alignsString = System.Text.ASCIIEncoding.ASCII.GetString(aligns)

        If lastColumnStartJ > 0 Then
            s2s = VBLeft(seq2, lastColumnStartJ) + s2s
            ' The seq2 lead gets blanks in qual2, so quality characters appear only under the
            ' aligned block.
            s2sq = VBstring(" "c, lastColumnStartJ) + s2sq
        End If

        If lastColumnStartI > 0 Then
            s1s = VBLeft(seq1, lastColumnStartI) + s1s
            s1sq = VBstring(" "c, lastColumnStartI) + s1sq
        End If

        If lastColumnStartI > lastColumnStartJ Then
            blankstring = VBstring(" "c, lastColumnStartI - lastColumnStartJ)
            s2s = blankstring + s2s
            s2sq = blankstring + s2sq
        End If

        If lastColumnStartI < lastColumnStartJ Then
            blankstring = VBstring(" "c, lastColumnStartJ - lastColumnStartI)
            s1s = blankstring + s1s
            s1sq = blankstring + s1sq
        End If

        If alignsString.Length < s1s.Length Then alignsString = VBstring(" "c, s1s.Length - alignsString.Length) + alignsString

        If bestj < n2 Then
            s2s = s2s + VBRight(seq2, n2 - bestj)
            s2sq = s2sq + VBstring(" "c, n2 - bestj)
        End If

        If besti < n1 Then
            s1s = s1s + VBRight(seq1, n1 - besti)
            s1sq = s1sq + VBstring(" "c, n1 - besti)
        End If

        ' qual2 is padded before seq2, so the length difference is measured before s2s grows; the
        ' reverse order would pad qual2 by zero.
        If s1s.Length > s2s.Length Then
            s2sq = s2sq + VBstring(" "c, s1s.Length - s2s.Length)
            s2s = s2s + VBstring(" "c, s1s.Length - s2s.Length)
        End If

        ' Same ordering reason: s1sq is padded while s1s still has its old length.
        If s1s.Length < s2s.Length Then
            s1sq = s1sq + VBstring(" "c, s2s.Length - s1s.Length)
            s1s = s1s + VBstring(" "c, s2s.Length - s1s.Length)
        End If

        If alignsString.Length < s1s.Length Then alignsString = alignsString + VBstring(" "c, s1s.Length - alignsString.Length)

        align.aligns = alignsString
        align.match = match
        align.mismatch = mismatch
        align.seq1 = s1s
        align.qual1 = s1sq
        align.qual2 = s2sq
        align.seq2 = s2s
        align.score = bestScore
        align.alignLength = cou

        Return align
    End Function

    ''' <summary>
    ''' Gapped local alignment with a linear gap cost. Each cell takes the best of a diagonal step
    ''' (MatchScore for identical or 'X' pairs, MismatchScore otherwise) and a vertical or
    ''' horizontal step costing GapScore; it is 0 when all three are negative. Ties prefer the
    ''' diagonal, then the step that consumes seq1. With SimpleMode True only score is set;
    ''' otherwise a traceback builds gapped strings and a marker line.
    ''' </summary>
    Public Function PairwiseAlignment_SW(ByVal seq1 As String, ByVal seq2 As String, Optional ByVal SimpleMode As Boolean = True, Optional ByVal MatchScore As Integer = 2, Optional ByVal MismatchScore As Integer = -1, Optional ByVal GapScore As Integer = -3) As Bioinfo.AlignmentResultStru

        Dim len1, len2 As Integer
        len1 = seq1.Length
        len2 = seq2.Length

        ' (len1+1) x (len2+1) cells, with row and column 0 left at 0; memory grows with the
        ' product of the lengths.
        Dim fm(len1, len2) As Integer
        Dim i, j As Integer
        Dim s1, s2, s3 As Integer
        Dim seq1Bytes As Byte()
        Dim seq2Bytes As Byte()
        Dim bestScore As Double
        Dim bestI, bestJ As Integer
        Dim align As AlignmentResultStru
        Dim s1a, s2a As String
        Dim align3 As Byte()

        seq1Bytes = System.Text.Encoding.ASCII.GetBytes(seq1)
        seq2Bytes = System.Text.Encoding.ASCII.GetBytes(seq2)

        For i = 1 To len1
            For j = 1 To len2
                If seq1Bytes(i - 1) = seq2Bytes(j - 1) Then
                    s1 = fm(i - 1, j - 1) + MatchScore
                ElseIf seq1Bytes(i - 1) = Asc("X") Or seq2Bytes(j - 1) = Asc("X") Then
                    s1 = fm(i - 1, j - 1) + MatchScore
                Else
                    s1 = fm(i - 1, j - 1) + MismatchScore
                End If

                s2 = fm(i - 1, j) + GapScore
                s3 = fm(i, j - 1) + GapScore

                ' Example with the defaults and a diagonal neighbour of 4: a match gives 6 and a
                ' mismatch 3, while a gap from a neighbour of 4 gives 1.
                If s1 < 0 And s2 < 0 And s3 < 0 Then
                    fm(i, j) = 0
                ElseIf s1 >= s2 And s1 >= s3 Then
                    fm(i, j) = s1
                ElseIf s2 >= s1 And s2 >= s3 Then
                    fm(i, j) = s2
                Else
                    fm(i, j) = s3
                End If
            Next
        Next

        bestScore = 0

        For i = 1 To len1
            For j = 1 To len2
                If bestScore < fm(i, j) Then
                    bestScore = fm(i, j)
                    bestI = i
                    bestJ = j
                End If
            Next
        Next

        If SimpleMode = False Then

            'construct 3 alignment strings and assign values
            i = bestI
            j = bestJ

            s1a = ""
            s2a = ""

            ' The best cell's own pair starts both strings; each loop step then prepends one
            ' column.
            s1a = seq1(i - 1)
            s2a = seq2(j - 1)

            While fm(i, j) > 0
                s1 = fm(i - 1, j - 1)
                s2 = fm(i - 1, j)
                s3 = fm(i, j - 1)

                ' Stops when all three neighbours are 0, which makes the current cell the start of
                ' the local alignment.
                If s1 = 0 And s2 = 0 And s3 = 0 Then Exit While

                ' The move goes to the largest neighbour, diagonal first on ties, instead of
                ' recomputing which move produced the cell.
                If s1 >= s2 And s1 >= s3 Then
                    i = i - 1
                    j = j - 1
                    s1a = seq1(i - 1) + s1a
                    s2a = seq2(j - 1) + s2a
                ElseIf s2 >= s1 And s2 >= s3 Then
                    i = i - 1
                    s1a = seq1(i - 1) + s1a
                    s2a = "-" + s2a
                Else
                    j = j - 1
                    s1a = "-" + s1a
                    s2a = seq2(j - 1) + s2a
                End If


            End While

            ' At loop exit the first aligned pair is seq1(i-1) and seq2(j-1), so i-1 and j-1
            ' letters precede it and are put back in front.
            If i > 1 Then
                s1a = Left(seq1, i - 1) + s1a
            End If

            If j > 1 Then
                s2a = Left(seq2, j - 1) + s2a
            End If

            ' Both strings hold a block of equal length, so left-padding the shorter one lines up
            ' the blocks.
            If s1a.Length > s2a.Length Then
                s2a = VBstring(" "c, s1a.Length - s2a.Length) + s2a
            ElseIf s1a.Length < s2a.Length Then
                s1a = VBstring(" "c, s2a.Length - s1a.Length) + s1a
            End If

            ' Mid is 1-based, so Mid(seq1, bestI+1) starts at the letter right after the best
            ' cell's letter.
            If bestI < seq1.Length Then
                s1a = s1a + Mid(seq1, bestI + 1)
            End If

            If bestJ < seq2.Length Then
                s2a = s2a + Mid(seq2, bestJ + 1)
            End If

            If s1a.Length > s2a.Length Then
                s2a = s2a + VBstring(" "c, s1a.Length - s2a.Length)
            ElseIf s1a.Length < s2a.Length Then
                s1a = s1a + VBstring(" "c, s2a.Length - s1a.Length)
            End If

            align.seq1 = s1a
            align.seq2 = s2a
            align.match = 0
            align.mismatch = 0
            'go through each 3 strings and assign matched and mismathced numbers
            align.gap = 0

            ReDim align3(s1a.Length - 1)

            seq1Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(s1a)
            seq2Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(s2a)

            For i = 0 To s1a.Length - 1

                ' Columns where either side has a code of 32 or less are padding; they get a blank
                ' marker and are not counted.
                If seq1Bytes(i) > 32 And seq2Bytes(i) > 32 Then
                    If seq1Bytes(i) = seq2Bytes(i) Then
                        align.match = align.match + 1
                        align3(i) = Asc("|")
                    ElseIf seq1Bytes(i) = Asc("-") Or seq2Bytes(i) = Asc("-") Then
                        align.gap = align.gap + 1
                        align3(i) = Asc("-")
                    ElseIf seq1Bytes(i) = Asc("X") Or seq2Bytes(i) = Asc("X") Then
                        align.match = align.match + 1
                        align3(i) = Asc("!")
                    Else
                        align.mismatch = align.mismatch + 1
                        align3(i) = Asc(".")
                    End If
                Else
                    align3(i) = Asc(" ")

                End If
            Next
            align.aligns = System.Text.ASCIIEncoding.ASCII.GetString(align3)

        End If
        ' score is the best cell value, set in both modes.
        align.score = bestScore

        Return align
    End Function


    ''' <summary>
    ''' Same matrix as PairwiseAlignment_SW, but the traceback collects bytes in reverse and
    ''' reverses them afterwards. The marker line tells gap sides apart: '~' where seq1 has the gap
    ''' and '_' where seq2 has it. It also fills gap and alignLength.
    ''' </summary>
    Public Function PairwiseAlignment_SW2(ByVal seq1 As String, ByVal seq2 As String, Optional ByVal SimpleMode As Boolean = True, Optional ByVal MatchScore As Integer = 2, Optional ByVal MismatchScore As Integer = -1, Optional ByVal GapScore As Integer = -3) As Bioinfo.AlignmentResultStru

        Dim len1, len2 As Integer
        len1 = seq1.Length
        len2 = seq2.Length

        Dim fm(len1, len2) As Integer
        Dim i, j As Integer
        Dim s1, s2, s3 As Integer
        Dim seq1Bytes As Byte()
        Dim seq2Bytes As Byte()
        Dim bestScore As Integer
        Dim bestI, bestJ As Integer
        Dim cou As Integer
        Dim Ia, Io As Integer
        Dim align As AlignmentResultStru
        Dim s1a, s2a, s3a As String
        Dim align1 As Byte()
        Dim align2 As Byte()
        Dim k, match, mismatch As Integer
        Dim gap As Integer
        Dim align3 As Byte()

        seq1Bytes = System.Text.Encoding.ASCII.GetBytes(seq1)
        seq2Bytes = System.Text.Encoding.ASCII.GetBytes(seq2)

        For i = 1 To len1
            For j = 1 To len2
                If seq1Bytes(i - 1) = seq2Bytes(j - 1) Then
                    s1 = fm(i - 1, j - 1) + MatchScore
                ElseIf seq1Bytes(i - 1) = Asc("X") Or seq2Bytes(j - 1) = Asc("X") Then
                    s1 = fm(i - 1, j - 1) + MatchScore
                Else
                    s1 = fm(i - 1, j - 1) + MismatchScore
                End If

                s2 = fm(i - 1, j) + GapScore
                s3 = fm(i, j - 1) + GapScore

                If s1 < 0 And s2 < 0 And s3 < 0 Then
                    fm(i, j) = 0
                ElseIf s1 >= s2 And s1 >= s3 Then
                    fm(i, j) = s1
                ElseIf s2 >= s1 And s2 >= s3 Then
                    fm(i, j) = s2
                Else
                    fm(i, j) = s3
                End If
            Next
        Next

        ReDim align1(len1 + len2)
        ReDim align2(len1 + len2)
        bestScore = 0

        For i = 1 To len1
            For j = 1 To len2
                If bestScore < fm(i, j) Then
                    bestScore = fm(i, j)
                    bestI = i
                    bestJ = j
                End If
            Next
        Next

        If SimpleMode = False Then

            'construct 3 alignment strings and assign values
            i = bestI
            j = bestJ

            cou = 0
            k = 0

            While fm(i, j) > 0

                s1 = fm(i - 1, j - 1)
                s2 = fm(i - 1, j)
                s3 = fm(i, j - 1)

                ' Each step records the pair of the cell being left. When all neighbours are 0,
                ' the current cell's pair is still recorded before stopping, so the starting pair
                ' is included.
                If s1 = 0 And s2 = 0 And s3 = 0 Then
                    i = i - 1
                    j = j - 1
                    align1(cou) = seq1Bytes(i)
                    cou = cou + 1
                    align2(k) = seq2Bytes(j)
                    k = k + 1
                    Exit While
                End If

                ' A vertical move pairs a seq1 letter with '-', and a horizontal one pairs '-'
                ' with a seq2 letter.
                If s1 >= s2 And s1 >= s3 Then
                    i = i - 1
                    j = j - 1
                    align1(cou) = seq1Bytes(i)
                    cou = cou + 1
                    align2(k) = seq2Bytes(j)
                    k = k + 1
                ElseIf s2 > s1 And s2 >= s3 Then
                    i = i - 1
                    align1(cou) = seq1Bytes(i)
                    cou = cou + 1
                    align2(k) = Asc("-")
                    k = k + 1
                Else
                    j = j - 1
                    align1(cou) = Asc("-")
                    cou = cou + 1
                    align2(k) = seq2Bytes(j)
                    k = k + 1
                End If

            End While

            ' Ia and Io count the seq1 and seq2 letters before the block.
            Ia = i
            Io = j

            ' cou and k grow together, so both arrays end with the same length.
            ReDim Preserve align1(cou - 1)
            ReDim Preserve align2(k - 1)

            align1 = ReverseByteArray(align1)
            align2 = ReverseByteArray(align2)

            match = 0
            mismatch = 0
            gap = 0
            align3 = New Byte(cou - 1) {}


            For i = 0 To cou - 1


                If align1(i) = align2(i) Then
                    match = match + 1
                    align3(i) = Asc("|")
                ElseIf align1(i) = Asc("X") Or align2(i) = Asc("X") Then
                    match = match + 1
                    align3(i) = Asc("!")
                ElseIf align1(i) = Asc("-") Then
                    gap = gap + 1
                    align3(i) = Asc("~")
                ElseIf align2(i) = Asc("-") Then
                    gap = gap + 1
                    align3(i) = Asc("_")
                Else
                    mismatch = mismatch + 1
                    align3(i) = Asc(".")

                End If

            Next

            s1a = System.Text.ASCIIEncoding.ASCII.GetString(align1)
            s2a = System.Text.ASCIIEncoding.ASCII.GetString(align2)
            s3a = System.Text.ASCIIEncoding.ASCII.GetString(align3)


            ' Flanks and padding follow the same steps as the ungapped routines: leads restored,
            ' the shorter lead blank-padded, markers left-padded, tails appended, and all three
            ' rows right-padded to one width.
            If Io > 0 Then s2a = VBLeft(seq2, Io) + s2a
            If Ia > 0 Then s1a = VBLeft(seq1, Ia) + s1a

            If Ia > Io Then s2a = VBstring(" "c, Ia - Io) + s2a
            If Ia < Io Then s1a = VBstring(" "c, Io - Ia) + s1a
            If s3a.Length < s1a.Length Then s3a = VBstring(" "c, s1a.Length - s3a.Length) + s3a
            If bestJ < len2 Then s2a = s2a + VBRight(seq2, len2 - bestJ)
            If bestI < len1 Then s1a = s1a + VBRight(seq1, len1 - bestI)

            If s1a.Length > s2a.Length Then s2a = s2a + VBstring(" "c, s1a.Length - s2a.Length)
            If s1a.Length < s2a.Length Then s1a = s1a + VBstring(" "c, s2a.Length - s1a.Length)
            If s3a.Length < s1a.Length Then s3a = s3a + VBstring(" "c, s1a.Length - s3a.Length)

            align.aligns = s3a
            align.match = match
            align.mismatch = mismatch
            align.seq1 = s1a
            align.seq2 = s2a
            align.alignLength = cou
            align.gap = gap
        End If
        ' score is set in both modes; the other fields only when SimpleMode is False.
        align.score = bestScore

        Return align
    End Function

    ''' <summary>
    ''' Gapped local alignment like PairwiseAlignment_SW, with both quality strings carried along;
    ''' the display rows are always built. A gap column gets '-' in that side's sequence row and a
    ''' blank in its quality row. The marker line uses only '|', '!' and '.', so a gap column is
    ''' marked '.' and counted as a mismatch unless the other side is 'X'.
    ''' </summary>
    Public Function PairwiseAlignment_SW_FASTQ(ByVal seq1 As String, ByVal qual1 As String, ByVal seq2 As String, ByVal qual2 As String, Optional ByVal MatchScore As Integer = 2, Optional ByVal MismatchScore As Integer = -1, Optional ByVal GapScore As Integer = -3) As Bioinfo.AlignmentResultStru
        'sequence1: contig or reference, could have gaps
        'sequence2: read/shotgun, no gaps

        Dim blankstring As String
        Dim fm(seq1.Length, seq2.Length) As Integer
        Dim match As Integer
        Dim aligns As Byte()
        Dim align1 As Byte()
        Dim align2 As Byte()
        Dim alignQ1 As Byte()
        Dim alignQ2 As Byte()
        Dim phred As Byte()
        Dim phred2 As Byte()
        Dim bestScore As Integer
        Dim seq1Bytes() As Byte
        Dim seq2Bytes() As Byte
        Dim lastColumnStartI, lastColumnStartJ As Integer
        Dim align As AlignmentResultStru
        Dim mismatch As Integer
        Dim i, j As Integer
        Dim s1s As String
        Dim s2s, s2sq, s1sq As String
        Dim alignsString As String
        Dim cou As Integer
        Dim n1 As Integer
        Dim n2 As Integer
        Dim s1, s2, s3 As Integer

        n1 = seq1.Length
        n2 = seq2.Length

        seq1Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(seq1)
        seq2Bytes = System.Text.ASCIIEncoding.ASCII.GetBytes(seq2)

        phred = Text.Encoding.ASCII.GetBytes(qual1)
        phred2 = Text.Encoding.ASCII.GetBytes(qual2)

        For i = 1 To seq1.Length
            For j = 1 To seq2.Length
                If seq1Bytes(i - 1) = seq2Bytes(j - 1) Then
                    s1 = fm(i - 1, j - 1) + MatchScore
                ElseIf seq1Bytes(i - 1) = Asc("X") Or seq2Bytes(j - 1) = Asc("X") Then
                    s1 = fm(i - 1, j - 1) + MatchScore
                Else
                    s1 = fm(i - 1, j - 1) + MismatchScore

                End If

                s2 = fm(i - 1, j) + GapScore
                s3 = fm(i, j - 1) + GapScore

                If s1 < 0 And s2 < 0 And s3 < 0 Then
                    fm(i, j) = 0
                ElseIf s1 >= s2 And s1 >= s3 Then
                    fm(i, j) = s1
                ElseIf s2 >= s1 And s2 >= s3 Then
                    fm(i, j) = s2
                Else
                    fm(i, j) = s3
                End If
            Next
        Next


        ReDim align1(n1 + n2)
        ReDim align2(n1 + n2)
        ReDim alignQ1(n1 + n2)
        ReDim alignQ2(n1 + n2)


        bestScore = 0

        Dim besti As Integer
        Dim bestj As Integer

        For i = 1 To seq1.Length
            For j = 1 To seq2.Length
                If bestScore < fm(i, j) Then
                    bestScore = fm(i, j)
                    besti = i

                    bestj = j
                End If
            Next
        Next


        i = besti
        j = bestj

        cou = 0

        ' When every neighbour is 0, the diagonal branch is taken, so the starting pair is
        ' recorded and the walk then stops on the zero cell.
        While fm(i, j) > 0

            s1 = fm(i - 1, j - 1)
            s2 = fm(i - 1, j)
            s3 = fm(i, j - 1)

            If s1 >= s2 And s1 >= s3 Then
                i = i - 1
                j = j - 1
                align1(cou) = seq1Bytes(i)
                align2(cou) = seq2Bytes(j)
                alignQ1(cou) = phred(i)
                alignQ2(cou) = phred2(j)
            ElseIf s2 >= s1 And s2 >= s3 Then
                i = i - 1
                align1(cou) = seq1Bytes(i)
                alignQ1(cou) = phred(i)
                align2(cou) = Asc("-")
                ' A blank quality character keeps qual2 aligned with the '-' in seq2.
                alignQ2(cou) = Asc(" ")
            Else
                j = j - 1
                align2(cou) = seq2Bytes(j)
                alignQ2(cou) = phred2(j)
                align1(cou) = Asc("-")
                alignQ1(cou) = Asc(" ")
            End If

            cou = cou + 1
        End While

        lastColumnStartI = i
        lastColumnStartJ = j

        ReDim Preserve align1(cou - 1)
        ReDim Preserve align2(cou - 1)
        ReDim Preserve alignQ1(cou - 1)
        ReDim Preserve alignQ2(cou - 1)
        align1 = ReverseByteArray(align1)
        align2 = ReverseByteArray(align2)
        alignQ1 = ReverseByteArray(alignQ1)
        alignQ2 = ReverseByteArray(alignQ2)

        match = 0
        mismatch = 0
        aligns = New Byte(cou - 1) {}

        For i = 0 To cou - 1
            If align1(i) = align2(i) Then
                match = match + 1
                aligns(i) = Asc("|")
            ElseIf align1(i) = Asc("X") Or align2(i) = Asc("X") Then
                match = match + 1
                aligns(i) = Asc("!")
            Else
                mismatch = mismatch + 1
                aligns(i) = Asc(".")
            End If
        Next

        s1s = System.Text.ASCIIEncoding.ASCII.GetString(align1)
        s2s = System.Text.ASCIIEncoding.ASCII.GetString(align2)
        s1sq = System.Text.ASCIIEncoding.ASCII.GetString(alignQ1)
        s2sq = System.Text.ASCIIEncoding.ASCII.GetString(alignQ2)
        alignsString = System.Text.ASCIIEncoding.ASCII.GetString(aligns)

        If lastColumnStartJ > 0 Then
            s2s = VBLeft(seq2, lastColumnStartJ) + s2s
            s2sq = VBstring(" "c, lastColumnStartJ) + s2sq
        End If

        If lastColumnStartI > 0 Then
            s1s = VBLeft(seq1, lastColumnStartI) + s1s
            s1sq = VBstring(" "c, lastColumnStartI) + s1sq
        End If

        If lastColumnStartI > lastColumnStartJ Then
            blankstring = VBstring(" "c, lastColumnStartI - lastColumnStartJ)
            s2s = blankstring + s2s
            s2sq = blankstring + s2sq
        End If

        If lastColumnStartI < lastColumnStartJ Then
            blankstring = VBstring(" "c, lastColumnStartJ - lastColumnStartI)
            s1s = blankstring + s1s
            s1sq = blankstring + s1sq

        End If

        If alignsString.Length < s1s.Length Then alignsString = VBstring(" "c, s1s.Length - alignsString.Length) + alignsString

        If bestj < n2 Then
            s2s = s2s + VBRight(seq2, n2 - bestj)
            s2sq = s2sq + VBstring(" "c, n2 - bestj)

        End If
        If besti < n1 Then
            s1s = s1s + VBRight(seq1, n1 - besti)
            s1sq = s1sq + VBstring(" "c, n1 - besti)
        End If

        If s1s.Length > s2s.Length Then
            s2sq = s2sq + VBstring(" "c, s1s.Length - s2s.Length)
            s2s = s2s + VBstring(" "c, s1s.Length - s2s.Length)
        End If
        If s1s.Length < s2s.Length Then

            s1sq = s1sq + VBstring(" "c, s2s.Length - s1s.Length)
            s1s = s1s + VBstring(" "c, s2s.Length - s1s.Length)
        End If

        If alignsString.Length < s1s.Length Then alignsString = alignsString + VBstring(" "c, s1s.Length - alignsString.Length)

        align.aligns = alignsString
        align.match = match
        align.mismatch = mismatch
        align.seq1 = s1s
        align.qual1 = s1sq
        align.qual2 = s2sq
        align.seq2 = s2s
        align.alignLength = cou
        align.score = bestScore

        Return align
    End Function

#End Region

#Region " Basic word search "
    ''' <summary>
    ''' Takes words of length L from seq2 every stepLength positions and counts those found anywhere
    ''' in seq1, returning True as soon as th of them are found. Example: L=3, stepLength=1 and seq2
    ''' 'ACGTA' give the words ACG, CGT and GTA; with th=2 the result is True once two of them occur
    ''' in seq1. A word repeated at two positions counts twice.
    ''' </summary>
    Public Function PairwiseWordSearch(ByRef seq1 As String, ByRef seq2 As String, ByVal L As Integer, Optional ByVal th As Integer = 2, Optional ByVal stepLength As Integer = 1) As Boolean
        'find another short sequence(word) contains in seq1 from seq2

        Dim len1 As Integer = seq1.Length
        Dim len2 As Integer = seq2.Length

        Dim i As Integer
        Dim n As Integer = 0
        Dim word As String
        Dim p As Integer

        ' Mid is 1-based, so i runs from 1 to len2-L+1, the last start that leaves L letters. If L
        ' exceeds len2, the loop does not run and the result is False.
        For i = 1 To len2 - L + 1 Step stepLength
            word = Mid(seq2, i, L)
            p = seq1.IndexOf(word)
            If p >= 0 Then
                n = n + 1
            End If
            If n >= th Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same test as PairwiseWordSearch, done with byte comparisons: each word of seq2 is compared
    ''' with every start in seq1 until the first exact match.
    ''' </summary>
    Public Function PairwiseWordSearch2(ByRef seq1 As String, ByRef seq2 As String, ByVal L As Integer, Optional ByVal th As Integer = 2, Optional ByVal stepLength As Integer = 1) As Boolean
        'find another short sequence(word) contains in seq1 from seq2
        Dim bytes1 As Byte()
        Dim bytes2 As Byte()
        Dim len1 As Integer = seq1.Length
        Dim len2 As Integer = seq2.Length

        Dim i, j, k As Integer
        Dim n As Integer = 0
        Dim misMatch As Boolean

        bytes1 = System.Text.Encoding.ASCII.GetBytes(seq1)
        bytes2 = System.Text.Encoding.ASCII.GetBytes(seq2)

        ' i and j are 0-based starts; len2-L and len1-L are the last starts that leave L bytes.
        For i = 0 To len2 - L Step stepLength
            For j = 0 To len1 - L
                misMatch = False
                For k = 0 To L - 1
                    If bytes2(i + k) <> bytes1(j + k) Then
                        misMatch = True
                        Exit For
                    End If
                Next
                If misMatch = False Then
                    n = n + 1
                    Exit For
                End If
            Next

            ' n grows by at most one per word, so an equality test cannot skip past a positive th.
            If n = th Then Return True
        Next
        Return False
    End Function

    'just like PairwiseWordSearch2, except compatible with 'X' in either sequence
    Public Function PairwiseWordSearch2X(ByRef seq1 As String, ByRef seq2 As String, ByVal L As Integer, Optional ByVal th As Integer = 2, Optional ByVal stepLength As Integer = 1) As Boolean
        'find another short sequence(word) contains in seq1 from seq2
        Dim bytes1 As Byte()
        Dim bytes2 As Byte()
        Dim len1 As Integer = seq1.Length
        Dim len2 As Integer = seq2.Length

        Dim i, j, k As Integer
        Dim n As Integer = 0
        Dim misMatch As Boolean

        bytes1 = System.Text.Encoding.ASCII.GetBytes(seq1)
        bytes2 = System.Text.Encoding.ASCII.GetBytes(seq2)

        For i = 0 To len2 - L Step stepLength
            For j = 0 To len1 - L
                misMatch = False
                For k = 0 To L - 1
                    ' A pair counts as different only when the bytes differ and neither is 'X', so
                    ' 'X' matches any letter on either side.
                    If bytes2(i + k) <> bytes1(j + k) AndAlso (bytes2(i + k) <> Asc("X") And bytes1(j + k) <> Asc("X")) Then
                        misMatch = True
                        Exit For
                    End If
                Next
                If misMatch = False Then
                    n = n + 1
                    Exit For
                End If
            Next

            If n = th Then Return True
        Next
        Return False
    End Function
#End Region

#Region "AlignmentResult modules"
    ''' <summary>
    ''' Takes a result whose seq1 row is no wider than seq2. Returns False if any column has a
    ''' character above code 32 in seq1 while seq2 has a blank or control character there, meaning
    ''' seq1 reaches past seq2's letters. True means every seq1 letter sits over a seq2 letter.
    ''' </summary>
    Public Function IsSeq1inSeq2(ByVal a As AlignmentResultStru) As Boolean

        Dim bytes1 As Byte()
        Dim bytes2 As Byte()
        Dim retbol As Boolean

        bytes1 = System.Text.Encoding.ASCII.GetBytes(a.seq1)
        bytes2 = System.Text.Encoding.ASCII.GetBytes(a.seq2)

        Dim i As Integer
        Dim mx As Integer = bytes1.GetUpperBound(0)

        retbol = True
        For i = 0 To mx
            If bytes1(i) > 32 And bytes2(i) <= 32 Then
                retbol = False
                Exit For
            End If
        Next

        Return retbol
    End Function

#End Region

#Region "Index Functions"

    ''' <summary>
    ''' Encodes length bytes from start as a base-4 number, first byte most significant, with U=0,
    ''' C=1, A=2, G=3. Only upper-case U, C, A and G are recognised; T and every other byte count as
    ''' 0. Up to 16 letters fit in a UInteger.
    ''' </summary>
    Public Function Position2Index_32(ByRef b As Byte(), ByVal start As Integer, ByVal length As Integer) As UInteger
        Dim i As Integer
        Dim k As Integer
        Dim value As UInteger = 0
        Dim v As Integer


        k = start + length - 1

        For i = start To k
            Select Case b(i)
                Case Asc("U") : v = 0
                Case Asc("C") : v = 1
                Case Asc("A") : v = 2
                Case Asc("G") : v = 3
                Case Else : v = 0
            End Select

            ' Example: the bytes 'CAG' give 1*16 + 2*4 + 3 = 27, the same value nt2ID gives for
            ' the string 'CAG'.
            value = value + v * (4 ^ (k - i))
        Next

        Return value
    End Function

    ''' <summary>
    ''' 64-bit form of Position2Index_32 for up to 32 letters. Each term is converted to ULong
    ''' before adding, so the running sum stays in integer arithmetic.
    ''' </summary>
    Public Function Position2Index_64(ByRef b As Byte(), ByVal start As Integer, ByVal length As Integer) As ULong
        Dim i As Integer
        Dim k As Integer
        Dim value As ULong = 0
        Dim v As Integer


        k = start + length - 1

        For i = start To k
            Select Case b(i)
                Case Asc("U") : v = 0
                Case Asc("C") : v = 1
                Case Asc("A") : v = 2
                Case Asc("G") : v = 3
                Case Else : v = 0
            End Select

            value = value + CULng(v) * CULng(4 ^ (k - i))
        Next

        Return value
    End Function
#End Region

#Region "FANSe result"
    ''' <summary>
    ''' One mapped read from a two-line record: name and sequence from the first line, and strand,
    ''' reference name, error count and position from the second.
    ''' </summary>
    Public Structure FANSeResultStru
        Dim name As String
        Dim seq As String
        Dim rev As Boolean
        Dim refname As String
        Dim err As Integer
        Dim pos As Integer
    End Structure

    ''' <summary>
    ''' Reads the whole file as pairs of tab-separated lines into a packed array starting at index
    ''' 0. On the second line of each pair, column 0 equal to 'F' means forward and anything else
    ''' sets rev; column 1 is the reference name, column 2 the error count, and column 3 the
    ''' position.
    ''' </summary>
    Public Function ReadFANSeResult(ByVal filename As String) As FANSeResultStru()
        Dim Answer As FANSeResultStru()
        ' Starts with ten million slots and doubles whenever the array is full; it is cut to the
        ' records read at the end.
        Dim m As Integer = 10000000
        Dim i As Integer
        ReDim Answer(m)

        ' This constructor asks for read and write access and shares only reading, unlike the
        ' other readers here, which open read-only with FileShare.ReadWrite.
        Dim Fs As New System.IO.FileStream(filename, IO.FileMode.Open)
        Dim Sr As New System.IO.StreamReader(Fs)

        Dim c, d As String
        Dim e() As String

        i = 0

        ' The body runs once before EndOfStream is tested, so the file must hold at least one
        ' record.
        Do
            c = Sr.ReadLine
            d = Sr.ReadLine

            e = c.Split(vbTab)
            Answer(i).name = e(0)
            Answer(i).seq = e(1)

            e = d.Split(vbTab)
            If e(0) = "F" Then
                Answer(i).rev = False
            Else
                Answer(i).rev = True
            End If

            Answer(i).err = Val(e(2))
            Answer(i).refname = e(1)
            Answer(i).pos = Val(e(3))
            i = i + 1

            If i = m Then
                m = m * 2
                ReDim Preserve Answer(m)
            End If

        Loop While Sr.EndOfStream = False

        Sr.Close()
        Fs.Close()
        ReDim Preserve Answer(i - 1)
        Return Answer
    End Function

    ''' <summary>
    ''' Parses one record from its two lines with the same column rules as ReadFANSeResult, for
    ''' callers that read the file themselves.
    ''' </summary>
    Public Function ReadOneFANSeResult(ByVal t1 As String, ByVal t2 As String) As FANSeResultStru
        Dim Answer As FANSeResultStru

        Dim e() As String

        e = t1.Split(vbTab)
        Answer.name = e(0)
        Answer.seq = e(1)

        e = t2.Split(vbTab)
        If e(0) = "F" Then
            Answer.rev = False
        Else
            Answer.rev = True
        End If

        Answer.err = Val(e(2))
        Answer.refname = e(1)
        Answer.pos = Val(e(3))

        Return Answer
    End Function

#End Region

End Module
