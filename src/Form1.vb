''' <summary>
''' The main window: trims and filters the reads of a FASTQ file through PrefilterOneRead.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Both start-up routines run when the window loads, so they have already run before either
    ''' button can be clicked.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BioinfoStartUp()
        ZMathStartUp()
    End Sub

    Private Sub ButtonBrowse_Click(sender As Object, e As EventArgs) Handles ButtonBrowse.Click
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then TextBoxInput.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub ButtonStart_Click(sender As Object, e As EventArgs) Handles ButtonStart.Click
        ' An empty or missing path returns here, before the output file is opened, so no output
        ' file gets created.
        If TextBoxInput.Text = "" OrElse Not IO.File.Exists(TextBoxInput.Text) Then
            LabelStatus.Text = "No input FASTQ file: " & TextBoxInput.Text
            Return
        End If

        ' CByte throws if the offset text is not a whole number from 0 to 255.
        Dim offset As Byte = CByte(ComboBoxOffset.Text)
        Dim adapter As Byte() = System.Text.Encoding.ASCII.GetBytes(TextBoxAdapter.Text)
        Dim r As FASTAstru
        Dim readCount, keptCount As Integer

        ' minQual is compared with the raw quality character, so the offset is added to it.
        Using sr As New IO.StreamReader(TextBoxInput.Text), sw As New IO.StreamWriter(TextBoxOutput.Text)
            Do Until sr.EndOfStream
                ' Modes are numbered from 1, so combo index 1 selects mode 2. With offset 33 and a
                ' minimum of 10, the raw cut-off is 43.
                r = PrefilterOneRead(sr, NumericMinLen.Value, NumericMaxLen.Value, CheckBoxMaxLen.Checked, ComboBoxMode.SelectedIndex + 1, adapter, offset, offset + NumericMinQual.Value, CheckBoxQuality.Checked)
                readCount = readCount + 1
                ' An empty sequence is how PrefilterOneRead marks a rejected read.
                If r.FASTAseq.Length > 0 Then
                    sw.Write("@" & r.FASTAname & vbLf & r.FASTAseq & vbLf & "+" & vbLf & r.FASTQquality & vbLf)
                    keptCount = keptCount + 1
                End If
            Loop
        End Using

        LabelStatus.Text = readCount & " reads read, " & keptCount & " kept"
    End Sub
End Class
