''' <summary>
''' A temporary folder for one test, deleted with it.
''' </summary>
Public Class Folder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "myfunc-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly WorkingFolder As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    ''' <summary>Writes the lines into a file below the folder in Windows-1252, as the simulator
    ''' keeps its files, and returns its full path.</summary>
    Public Function Write(name As String, ParamArray lines As String()) As String
        Dim file = IO.Path.Combine(Path, name)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, String.Join(vbCrLf, lines) & vbCrLf, Text.Encoding.GetEncoding(1252))
        Return file
    End Function

    ''' <summary>Makes the folder the working folder until the test ends, for the jobs that
    ''' upper-case their path: the test lays its files out in upper case below it.</summary>
    Public Sub Enter()
        Environment.CurrentDirectory = Path
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = WorkingFolder
        Directory.Delete(Path, True)
    End Sub
End Class
