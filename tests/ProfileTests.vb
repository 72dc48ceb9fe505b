''' <summary>
''' Reads, deletes and lists entries of INI-style files written through Folder. Section and key
''' names match regardless of case, values lose surrounding spaces and quotes, and a missing key or
''' section reads as an empty string; a backslashed path reads the same file. Deleting a key leaves
''' the same key in other sections, and deleting a section takes its keys while later reads still
''' work. INI_Einlesen lists the FileNN entries of index.ini's TreeOrder without EmptyLine.inf and
''' sources.INF, then appends the index path, and gives nothing for a missing folder.
''' </summary>
Public Class ProfileTests
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    <Fact>
    Public Sub INI_Eintrag_Lesen_ReadsAValueWithoutQuotesAndEmptyWhenMissing()
        Using dir As New Folder
            Dim file = dir.Write("a.inf", "[Trucks_00]", "Name_GER = ""Lastwagen"" ", "Icon=3")
            Assert.Equal("Lastwagen", Ini.INI_Eintrag_Lesen(file, "trucks_00", "NAME_GER"))
            Assert.Equal("3", Ini.INI_Eintrag_Lesen(file.Replace("/", "\"), "Trucks_00", "Icon"))
            Assert.Equal("", Ini.INI_Eintrag_Lesen(file, "Trucks_00", "Name_ENG"))
            Assert.Equal("", Ini.INI_Eintrag_Lesen(file, "Trucks_01", "Icon"))
        End Using
    End Sub

    <Fact>
    Public Sub EintragLoeschen_RemovesOnlyThatKey()
        Using dir As New Folder
            Dim file = dir.Write("a.inf", "[A]", "x=1", "y=2", "[B]", "x=3")
            Ini.EintragLoeschen("A", "x", file)
            Assert.Equal({"[A]", "y=2", "[B]", "x=3"}, IO.File.ReadAllLines(file))
        End Using
    End Sub

    <Fact>
    Public Sub AbschnittLoeschen_RemovesTheSectionWithItsKeys()
        Using dir As New Folder
            Dim file = dir.Write("a.inf", "[A]", "x=1", "[B]", "x=3")
            Ini.AbschnittLoeschen("a", file)
            Assert.Equal({"[B]", "x=3"}, IO.File.ReadAllLines(file))
            Assert.Equal("3", Ini.INI_Eintrag_Lesen(file, "B", "x"))
        End Using
    End Sub

    <Fact>
    Public Sub INI_Einlesen_ListsTheCategoryFilesThenIndexPath()
        Using dir As New Folder
            dir.Write("index.ini", "[TreeOrder]", "File00=""Trucks.inf""", "File01=EmptyLine.inf", "File03=sources.INF", "File12=Busse.inf")
            Dim result = Ini.INI_Einlesen(dir.Path, 0, 0)
            Assert.Equal({"Trucks.inf", "Busse.inf", dir.Path & "\index.ini"}, result)
            Assert.Empty(Ini.INI_Einlesen(dir.Path & "/missing", 0, 0))
        End Using
    End Sub
End Class
