''' <summary>
''' A temporary folder for the small input files that the tests write.
''' </summary>
Public Module TestFiles
    Public Function WriteTemp(ByVal name As String, ByVal text As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "prefiltering-tests")
        Directory.CreateDirectory(folder)
        Dim fn As String = Path.Combine(folder, name)
        File.WriteAllText(fn, text)
        Return fn
    End Function
End Module
