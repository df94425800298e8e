''' <summary>
''' Drives Form1 through its controls and Start button, then checks both the status line and the
''' file written. The second test checks that a missing input stops Start before any output file
''' appears.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub StartFiltersTheInputFileIntoTheOutputFile()
        Dim input As String = WriteTemp("window-in.fastq",
            "@r1" & vbLf & "ACGTACGTAAAA" & vbLf & "+" & vbLf & "IIIIIIIIIIII" & vbLf &
            "@r2" & vbLf & "AAAAAA" & vbLf & "+" & vbLf & "IIIIII" & vbLf &
            "@r3" & vbLf & "GGGGCCCCAA" & vbLf & "+" & vbLf & "IIIIII#III" & vbLf)
        Dim output As String = Path.ChangeExtension(input, ".out.fastq")
        Using f As New Form1()
            f.Show()
            f.TextBoxInput.Text = input
            f.TextBoxOutput.Text = output
            ' Index 1 selects mode 2, the trailing-A trim.
            f.ComboBoxMode.SelectedIndex = 1
            f.NumericMinLen.Value = 4
            f.CheckBoxMaxLen.Checked = True
            f.NumericMaxLen.Value = 6
            f.CheckBoxQuality.Checked = True
            f.NumericMinQual.Value = 10
            f.ButtonStart.PerformClick()
            ' r1 is cut to 6 bases by the length cap, and r2 is all A, so the mode-2 trim empties
            ' it. r3 ends as GGGGCC, which both the quality cut before '#' and the 6-base cap
            ' would give.
            Assert.Equal("3 reads read, 2 kept", f.LabelStatus.Text)
        End Using
        Assert.Equal("@r1" & vbLf & "ACGTAC" & vbLf & "+" & vbLf & "IIIIII" & vbLf &
                     "@r3" & vbLf & "GGGGCC" & vbLf & "+" & vbLf & "IIIIII" & vbLf, File.ReadAllText(output))
    End Sub

    <Fact>
    Public Sub StartWithoutAnInputFileWritesNothing()
        Dim output As String = WriteTemp("window-none.fastq", "")
        ' The file is deleted so the final check can show that Start created nothing.
        File.Delete(output)
        Using f As New Form1()
            f.Show()
            f.TextBoxInput.Text = output & ".missing"
            f.TextBoxOutput.Text = output
            f.ButtonStart.PerformClick()
            Assert.StartsWith("No input FASTQ file", f.LabelStatus.Text)
        End Using
        Assert.False(File.Exists(output))
    End Sub
End Class
