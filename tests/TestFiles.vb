''' <summary>
''' A temporary folder for the small input files that the tests write, and ASCII bytes of a sequence.
''' </summary>
Public Module TestFiles
    Public Function WriteTemp(ByVal name As String, ByVal text As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "prefiltering-tests")
        Directory.CreateDirectory(folder)
        Dim fn As String = Path.Combine(folder, name)
        File.WriteAllText(fn, text)
        Return fn
    End Function

    Public Function Bytes(ByVal s As String) As Byte()
        Return System.Text.Encoding.ASCII.GetBytes(s)
    End Function
End Module
