''' <summary>
''' Prints the category files that index.ini in the given folder lists, each with its header name.
''' </summary>
Module Program
    Sub Main(args As String())
        Dim ini As New MyFunc.IniFileAccess
        Dim files = ini.INI_Einlesen(args(0), 0, 0)
        ' The last entry is the path of index.ini itself.
        For Each name In files.Take(files.Count - 1)
            Console.WriteLine(name & ": " & ini.HeaderLesen(args(0) & "\" & name))
        Next
    End Sub
End Module
