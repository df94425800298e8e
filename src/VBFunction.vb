''' <summary>
''' My VB function that were operated in old versions of VB6.
''' Now in VB.NET they are obsolete, so I have to implement them
''' </summary>
''' <remarks></remarks>
Module VBFunction

    'Generate the string composed of identical characters
    'i.e. vsting('a',10) --> 'aaaaaaaaaa'
    Public Function VBstring(ByVal c As Char, ByVal n As Integer) As String
        ' c must be an ASCII character, since the bytes are decoded as ASCII. n = 0 gives an empty
        ' string, and a negative n fails in ReDim.
        Dim x() As Byte
        ReDim x(0 To n - 1)
        Dim t As Byte
        t = Asc(c)
        Dim i As Integer
        For i = 0 To n - 1
            x(i) = t
        Next
        Return System.Text.ASCIIEncoding.ASCII.GetString(x)

    End Function

    ''' <summary>
    ''' Return the left part of the string S with N charcters
    ''' s='0123456'
    ''' VBLeft(s,3) will be 012
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="n"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VBLeft(ByVal s As String, ByVal n As Integer) As String
        ' Strings.Left returns the whole string when n is at least its length.
        Return Left(s, n)
    End Function


    ''' <summary>
    ''' Return the right part of the string S with N charcters
    ''' s='0123456'
    ''' VBRight(s,3) will be 456
    ''' </summary>
    ''' <param name="s"></param>
    ''' <param name="n"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VBRight(ByVal s As String, ByVal n As Integer) As String
        Dim l As Integer
        l = s.Length
        ' Mid is 1-based. For s = "0123456" (l = 7) and n = 3 the start is 5, giving "456". n must
        ' not exceed s.Length, because a start below 1 makes Mid throw.
        Return Mid(s, l - n + 1)
    End Function

    '''<summary>
    ''' swap two integer
    ''' </summary>
    Public Sub swap(ByRef a As Integer, ByRef b As Integer)
        Dim t As Integer
        t = a
        a = b
        b = t
    End Sub

    '''<summary>
    ''' swap two long
    ''' </summary>
    Public Sub swap(ByRef a As Long, ByRef b As Long)
        Dim t As Long
        t = a
        a = b
        b = t
    End Sub

    '''<summary>
    ''' swap two single
    ''' </summary>
    Public Sub swap(ByRef a As Single, ByRef b As Single)
        Dim t As Single
        t = a
        a = b
        b = t
    End Sub

    '''<summary>
    ''' swap two double
    ''' </summary>
    Public Sub swap(ByRef a As Double, ByRef b As Double)
        Dim t As Double
        t = a
        a = b
        b = t
    End Sub

    '''<summary>
    ''' swap two string
    ''' </summary>
    Public Sub swap(ByRef a As String, ByRef b As String)
        Dim t As String
        t = a
        a = b
        b = t
    End Sub

    '''<summary>
    ''' swap two variant
    ''' </summary>
    Public Sub swap(ByRef a As Object, ByRef b As Object)
        Dim t As Object
        t = a
        a = b
        b = t
    End Sub

    ''' <summary>
    ''' Reverse a array of BYTE
    ''' i.i a=()0,1,2,3,4,5,6,7,8,9), then reverse a will equal to (9,8,7,6,5,4,3,2,1,0)
    ''' </summary>
    ''' <param name="a"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReverseByteArray(ByRef a() As Byte) As Byte()
        ' A new array is built, and a keeps its order even though it is passed ByRef. An empty
        ' array gives n = -1 and an empty result.
        Dim n As Integer
        n = a.GetUpperBound(0)
        Dim result(0 To n) As Byte
        Dim i As Integer
        For i = 0 To n
            result(n - i) = a(i)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Find the first index of all chars and digits in the string s
    ''' i.e. s = 'ABC 123' the 3 will be returned
    ''' </summary>
    ''' <param name="s"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindFirstNonCharDigit(ByVal s As String) As Integer
        Dim i As Integer
        For i = 0 To s.Length - 1
            If Char.IsLetterOrDigit(s(i)) = False Then Exit For
        Next
        ' After a full pass i equals s.Length, so -1 means every character is a letter or digit.
        ' An empty string also gives -1.
        If i = s.Length Then Return -1
        Return i
    End Function

    ''' <summary>
    ''' fn='C:\test\AQQ.txt' GetFileExtension will be 'txt'
    ''' </summary>
    ''' <param name="fn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFileExtension(ByVal fn As String) As String
        Dim t As Integer
        ' The last dot anywhere in fn is used, including one inside a folder name. LastIndexOf is
        ' 0-based and Mid is 1-based, so t + 2 starts just after the dot: "C:\test\AQQ.txt" gives
        ' t = 11 and Mid(fn, 13) = "txt".
        t = fn.LastIndexOf(".")
        If t >= 0 Then
            Return Mid(fn, t + 2)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' fn='C:\test\AQQ.txt' FileNameWithoutPath will be 'AQQ.txt'
    ''' </summary>
    ''' <param name="fn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFileNameWithoutPath(ByVal fn As String) As String
        Dim t As Integer
        ' Only a backslash separates folders. For "C:\test\AQQ.txt", t = 7 and Mid(fn, 9) gives
        ' "AQQ.txt". With no backslash, fn is returned whole.
        t = fn.LastIndexOf("\")
        If t >= 0 Then
            Return Mid(fn, t + 2)
        End If
        Return fn
    End Function

    ''' <summary>
    ''' fn='C:\test\AQQ.txt' GetFileNameWithoutPathExt will be 'AQQ' 
    ''' </summary>
    ''' <param name="fn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFileNameWithoutPathExt(ByVal fn As String) As String
        Dim t As String
        t = GetFileNameWithoutPath(fn)
        Dim p As Integer
        ' Only the bare name is searched, so dots in folder names do not count. p equals the
        ' number of characters before the dot: "AQQ.txt" gives p = 3 and "AQQ".
        p = t.LastIndexOf(".")
        If p >= 0 Then
            Return VBLeft(t, p)
        End If
        Return t
    End Function

    ''' <summary>
    ''' Get the file path excluding the filename
    ''' i.e.fn='C:\test\AQQ.txt' GetFilePath will be ‘C:\test’, 
    ''' while VB.Left(filename,InstrRev(filename,'\')-2) will be ‘C:\tes’
    ''' </summary>
    ''' <param name="fn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFilePath(ByVal fn As String) As String
        Dim p As Integer
        ' p counts the characters before the last backslash, so the result has no trailing
        ' separator: p = 7 gives "C:\test". Without a backslash the path is empty.
        p = fn.LastIndexOf("\")
        If p >= 0 Then
            Return VBLeft(fn, p)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Get the filename path with out extension
    ''' i.e.fn='C:\test\AQQ.txt' GetFileNameWithPathWOExt will be ‘C:\test\AQQ’
    ''' </summary>
    ''' <param name="fn"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFileNameWithPathWOExt(ByVal fn As String) As String
        ' The backslash dropped by GetFilePath is put back between the folder and the bare name;
        ' a name with no folder part comes back without one.
        If fn.LastIndexOf("\") < 0 Then Return GetFileNameWithoutPathExt(fn)
        Return GetFilePath(fn) & "\" & GetFileNameWithoutPathExt(fn)
    End Function

    ''' <summary>
    ''' Faster than using function Microsoft.visualbasic.FileIO.ReadLine, no reason to import that library
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadLinesToStringArray(ByVal filename As String) As String()
        Dim lines As Integer

        Dim sr As IO.StreamReader
        ' FileShare.ReadWrite lets the file be read while another process still holds it open for
        ' writing.
        Dim fs As New IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(fs)
        lines = 0
        ' The loop body runs at least once, so an empty file counts as one line and result(1)
        ' comes back Nothing.
        Do
            Dim l As String
            l = sr.ReadLine
            lines = lines + 1
        Loop While sr.EndOfStream <> True
        sr.Close()
        fs.Close()

        ' Slot 0 is left Nothing. Lines sit at indices 1 to lines, and the numeric readers below
        ' keep this 1-based layout.
        Dim result(0 To lines) As String

        ' The file is opened a second time because the line count must be known before the
        ' fixed-size array can be allocated.
        fs = New IO.FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
        sr = New IO.StreamReader(fs)
        Dim i As Integer
        For i = 1 To lines
            result(i) = sr.ReadLine()
        Next i
        sr.Close()
        fs.Close()
        Return result
    End Function

    ''' <summary>
    ''' Read a text file SEQUENTIALLY to INTEGER ARRAY index from 1 to LINES NUMBER in FILE
    ''' Faster than using function Microsoft.visualbasic.FileIO.ReadLine, no reason to import that library
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadLinesToIntegerArray(ByVal filename As String) As Integer()
        Dim a() As String
        a = ReadLinesToStringArray(filename)
        Dim n As Integer, i As Integer
        ' n is the line count. result(0) stays 0 and is not part of the data.
        n = a.GetUpperBound(0)
        Dim result(0 To n) As Integer
        For i = 1 To n
            ' Each line must hold a number. CInt throws on blank or non-numeric text and rounds
            ' fractions to the nearest even integer, e.g. "2.5" gives 2.
            result(i) = CInt(a(i))
        Next i
        Return result
    End Function

    ''' <summary>
    ''' Read a text file SEQUENTIALLY to LONG ARRAY AS a(1).,...,a(LINES NUMBER) in FILE
    ''' Faster than using function Microsoft.visualbasic.FileIO.ReadLine, no reason to import that library
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadLinesToLongArray(ByVal filename As String) As Long()
        Dim a() As String
        a = ReadLinesToStringArray(filename)
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim result(0 To n) As Long
        For i = 1 To n
            result(i) = CLng(a(i))
        Next i
        Return result
    End Function

    ''' <summary>
    ''' Read a text file SEQUENTIALLY to SINGLE ARRAY AS a(1).,...,a(LINES NUMBER) in FILE
    ''' Faster than using function Microsoft.visualbasic.FileIO.ReadLine, no reason to import that library
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadLinesToSingleArray(ByVal filename As String) As Single()
        Dim a() As String
        a = ReadLinesToStringArray(filename)
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim result(0 To n) As Single
        For i = 1 To n
            ' CSng, like CDbl further down, reads the text with the current culture's number
            ' format.
            result(i) = CSng(a(i))
        Next i
        Return result
    End Function

    ''' <summary>
    ''' Read a text file SEQUENTIALLY to DOUBLE ARRAY AS a(1).,...,a(LINES NUMBER) in FILE
    ''' Faster than using function Microsoft.visualbasic.FileIO.ReadLine, no reason to import that library
    ''' </summary>
    ''' <param name="filename"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ReadLinesToDoubleArray(ByVal filename As String) As Double()
        Dim a() As String
        a = ReadLinesToStringArray(filename)
        Dim n As Integer, i As Integer
        n = a.GetUpperBound(0)
        Dim result(0 To n) As Double
        For i = 1 To n
            result(i) = CDbl(a(i))
        Next i
        Return result
    End Function
End Module
