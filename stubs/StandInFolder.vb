' Helper of the device and Core stand-ins: the folder named by STANDIN_DIR feeds them.
Imports System.IO

Friend Module StandInFolder

    ''' <summary>The path of a file in STANDIN_DIR, or Nothing while the variable is not set.</summary>
    Friend Function FilePath(ByVal name As String) As String
        Dim folder As String = Environment.GetEnvironmentVariable("STANDIN_DIR")
        Return If(String.IsNullOrEmpty(folder), Nothing, Path.Combine(folder, name))
    End Function

    ''' <summary>The file's non-blank lines, trimmed; none when the file is missing.</summary>
    Friend Function ReadLines(ByVal name As String) As List(Of String)
        Dim file As String = FilePath(name)
        If file Is Nothing OrElse Not IO.File.Exists(file) Then Return New List(Of String)
        Return IO.File.ReadAllLines(file).Select(Function(l) l.Trim()).Where(Function(l) l.Length > 0).ToList()
    End Function

End Module
