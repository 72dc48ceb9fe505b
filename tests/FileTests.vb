''' <summary>Model files in the resources, the layout XML and the small helpers.</summary>
Public Class FileTests
    ''' <summary>
    ''' xUnit creates a new instance of the test class for each test, so no IniFileAccess state
    ''' carries over from one test to the next.
    ''' </summary>
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    ''' <summary>
    ''' Turns one file below the test folder into one word of the expected strings: its trimmed
    ''' text, or "-" when it is absent, so a moved file shows as "-" at its old place.
    ''' </summary>
    Private Shared Function Content(dir As Folder, name As String) As String
        Dim file = IO.Path.Combine(dir.Path, name)
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file).Trim(), "-")
    End Function

    ''' <summary>An older resource copy is replaced, a newer one stays while the INI moves all the
    ''' same, and without a resource copy both move and the answer is False.</summary>
    <Theory>
    <InlineData(2010, 2000, True, "neu neu - -")>
    <InlineData(2000, 2010, True, "alt neu neu -")>
    <InlineData(2000, 0, False, "neu neu - -")>
    Public Sub DateiVerschieben_MovesTheIniAndTheModelOverAnOlderResourceCopy(unpacked As Integer, resource As Integer, existed As Boolean, expected As String)
        Using dir As New Folder
            ' DateiVerschieben gets a relative path, so the temp folder must be the working folder
            ' before the call.
            dir.Enter()
            dir.Write("RESOURCEN.UNP/LOKS/LOK.INI", "neu")
            IO.File.SetLastWriteTime(dir.Write("RESOURCEN.UNP/LOKS/LOK.3DM", "neu"), New Date(unpacked, 1, 1))
            ' The target folder exists in every case, so the case without a resource copy differs
            ' only by its missing files.
            Directory.CreateDirectory(IO.Path.Combine(dir.Path, "RESOURCEN/LOKS"))
            If resource > 0 Then
                dir.Write("RESOURCEN/LOKS/LOK.INI", "alt")
                IO.File.SetLastWriteTime(dir.Write("RESOURCEN/LOKS/LOK.3DM", "alt"), New Date(resource, 1, 1))
            End If
            Assert.Equal(existed, Ini.DateiVerschieben(".\RESOURCEN.UNP\LOKS\LOK.3DM"))
            Dim files = {"RESOURCEN/LOKS/LOK.3DM", "RESOURCEN/LOKS/LOK.INI", "RESOURCEN.UNP/LOKS/LOK.3DM", "RESOURCEN.UNP/LOKS/LOK.INI"}
            ' The words follow the packed model, packed INI, unpacked model and unpacked INI. An
            ' unpacked model from 2010 replaces a resource copy from 2000, giving "neu neu - -".
            ' When the resource copy is newer, its model stays "alt" and the unpacked model stays
            ' too, while the INI still moves.
            Assert.Equal(expected, String.Join(" ", files.Select(Function(f) Content(dir, f))))
        End Using
    End Sub

    <Fact>
    Public Sub DummyErmitteln_And_ResourcenEntpakt_FindTheModelWhereTheUnpackedCopyWins()
        Using dir As New Folder
            ' Neither Resourcen nor Resourcen.unp exists yet, so both lookups report nothing.
            Dim res = dir.Path & "\Resourcen"
            Assert.Null(Ini.DummyErmitteln(res))
            Assert.False(Ini.ResourcenEntpakt(res))
            dir.Write("Resourcen/Signale/Signale/Signal_unsichtbar.3dm", "")
            dir.Write("Resourcen.unp/Rollmaterial/Schiene/Lokomotiven/DAMPFLOK89.3dm", "")
            ' The unpacked folder holds only a different model here, so the signal still comes
            ' from the packed folder; once the same model is written under Resourcen.unp, that
            ' path wins.
            Assert.Equal(res & "\Signale\Signale\Signal_unsichtbar.3dm", Ini.DummyErmitteln(res))
            Assert.True(Ini.ResourcenEntpakt(res))
            dir.Write("Resourcen.unp/Signale/Signale/Signal_unsichtbar.3dm", "")
            Assert.Equal(res & ".unp\Signale\Signale\Signal_unsichtbar.3dm", Ini.DummyErmitteln(res))
        End Using
    End Sub

    <Fact>
    Public Sub Anlage_Einlesen_ListsTheNamesOfOneSegmentOnce()
        Using dir As New Folder
            Dim file = dir.Write("Anlage.xml",
                "<sutrackp>",
                "  <Gleissystem>",
                "    <Gleis gsbname=""Gerade""><Meldung name=""Signal1""/><Meldung name=""Gerade""/></Gleis>",
                "    <Gleis gsbname=""Weiche""/>",
                "    <Gleis><Meldung name=""Ohne Gleis""/></Gleis>",
                "    <Gleis gsbname=""Gerade""><Meldung name=""Signal2""/></Gleis>",
                "  </Gleissystem>",
                "  <Gleissystem><Gleis gsbname=""Strasse""/></Gleissystem>",
                "  <Gebaeudesammlung><Immobile gsbname=""Haus""/><Immobile gsbname=""Kirche""/><Immobile gsbname=""Haus""/></Gebaeudesammlung>",
                "  <Goods><Good gsbname=""Kiste""/><Good gsbname=""Kiste""/></Goods>",
                "  <Fuhrpark>",
                "    <Zugverband><Rollmaterial typ=""Lok.rss""/><Rollmaterial typ=""Wagen.rss""/></Zugverband>",
                "    <Zugverband><Rollmaterial typ=""Lok.rss""/></Zugverband>",
                "  </Fuhrpark>",
                "</sutrackp>")
            ' First Gleissystem in document order: each track's gsbname, then its Meldung names.
            ' The second "Gerade" and the Meldung named "Gerade" drop out as duplicates, and the
            ' Meldung of the track without gsbname is left out.
            Assert.Equal({"Gerade", "Signal1", "Weiche", "Signal2"}, Ini.Anlage_Einlesen(file, "Gleis", 0))
            Assert.Equal({"Strasse"}, Ini.Anlage_Einlesen(file, "Gleis", 1))
            Assert.Equal({"Haus", "Kirche"}, Ini.Anlage_Einlesen(file, "Immobilie", 0))
            ' The index 3 still yields the single Goods list, with the duplicate "Kiste" listed
            ' once.
            Assert.Equal({"Kiste"}, Ini.Anlage_Einlesen(file, "Güter", 3))
            ' Rollmaterial names come from typ with "\Rollmaterial\" in front and appear once
            ' across both trains.
            Assert.Equal({"\Rollmaterial\Lok.rss", "\Rollmaterial\Wagen.rss"}, Ini.Anlage_Einlesen(file, "Rollmaterial", 0))
            ' The category name is matched case-sensitively, so "gleis" finds nothing.
            Assert.Empty(Ini.Anlage_Einlesen(file, "gleis", 0))
        End Using
    End Sub

    <Fact>
    Public Sub FromBase64_DecodesTheText()
        Assert.Equal("Hallo Welt", Ini.FromBase64("SGFsbG8gV2VsdA=="))
    End Sub

    <Fact>
    Public Sub GetAsci_GivesTheCodeOfTheFirstCharacter()
        ' "A" gives "65", its decimal code, as text.
        Assert.Equal("65", Ini.GetAsci("Abc"))
    End Sub
End Class
