''' <summary>Model files in the resources, the layout XML and the small helpers.</summary>
Public Class FileTests
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    ''' <summary>An unpacked model with its INI, and the resource copy where one is given.</summary>
    Private Shared Sub Models(dir As Folder, unpackedDate As Date, resourceDate As Date?)
        dir.Enter()
        dir.Write("RESOURCEN.UNP/LOKS/LOK.INI", "neu")
        IO.File.SetLastWriteTime(dir.Write("RESOURCEN.UNP/LOKS/LOK.3DM", "neu"), unpackedDate)
        If resourceDate Is Nothing Then Return
        dir.Write("RESOURCEN/LOKS/LOK.INI", "alt")
        IO.File.SetLastWriteTime(dir.Write("RESOURCEN/LOKS/LOK.3DM", "alt"), resourceDate.Value)
    End Sub

    Private Shared Function Content(dir As Folder, name As String) As String
        Dim file = IO.Path.Combine(dir.Path, name)
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file).Trim(), "-")
    End Function

    <Fact>
    Public Sub DateiVerschieben_MovesModelAndIniOverAnOlderResourceCopy()
        Using dir As New Folder
            Models(dir, New Date(2010, 1, 1), New Date(2000, 1, 1))
            Assert.True(Ini.DateiVerschieben(".\RESOURCEN.UNP\LOKS\LOK.3DM"))
            Assert.Equal({"neu", "neu", "-", "-"}, {"RESOURCEN/LOKS/LOK.3DM", "RESOURCEN/LOKS/LOK.INI", "RESOURCEN.UNP/LOKS/LOK.3DM", "RESOURCEN.UNP/LOKS/LOK.INI"}.Select(Function(f) Content(dir, f)))
        End Using
    End Sub

    <Fact>
    Public Sub DateiVerschieben_KeepsANewerResourceCopyButMovesTheIni()
        Using dir As New Folder
            Models(dir, New Date(2000, 1, 1), New Date(2010, 1, 1))
            Assert.True(Ini.DateiVerschieben(".\RESOURCEN.UNP\LOKS\LOK.3DM"))
            Assert.Equal({"alt", "neu", "neu", "-"}, {"RESOURCEN/LOKS/LOK.3DM", "RESOURCEN/LOKS/LOK.INI", "RESOURCEN.UNP/LOKS/LOK.3DM", "RESOURCEN.UNP/LOKS/LOK.INI"}.Select(Function(f) Content(dir, f)))
        End Using
    End Sub

    <Fact>
    Public Sub DateiVerschieben_AnswersFalseAndMovesWhenTheResourcesLackTheModel()
        Using dir As New Folder
            Models(dir, New Date(2000, 1, 1), Nothing)
            Directory.CreateDirectory(IO.Path.Combine(dir.Path, "RESOURCEN/LOKS"))
            Assert.False(Ini.DateiVerschieben(".\RESOURCEN.UNP\LOKS\LOK.3DM"))
            Assert.Equal({"neu", "neu", "-"}, {"RESOURCEN/LOKS/LOK.3DM", "RESOURCEN/LOKS/LOK.INI", "RESOURCEN.UNP/LOKS/LOK.3DM"}.Select(Function(f) Content(dir, f)))
        End Using
    End Sub

    <Fact>
    Public Sub DummyErmitteln_And_ResourcenEntpakt_FindTheModelWhereTheUnpackedCopyWins()
        Using dir As New Folder
            Dim res = dir.Path & "\Resourcen"
            Assert.Null(Ini.DummyErmitteln(res))
            Assert.False(Ini.ResourcenEntpakt(res))
            dir.Write("Resourcen/Signale/Signale/Signal_unsichtbar.3dm", "")
            dir.Write("Resourcen.unp/Rollmaterial/Schiene/Lokomotiven/DAMPFLOK89.3dm", "")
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
            Assert.Equal({"Gerade", "Signal1", "Weiche", "Signal2"}, Ini.Anlage_Einlesen(file, "Gleis", 0))
            Assert.Equal({"Strasse"}, Ini.Anlage_Einlesen(file, "Gleis", 1))
            Assert.Equal({"Haus", "Kirche"}, Ini.Anlage_Einlesen(file, "Immobilie", 0))
            Assert.Equal({"Kiste"}, Ini.Anlage_Einlesen(file, "Güter", 3))
            Assert.Equal({"\Rollmaterial\Lok.rss", "\Rollmaterial\Wagen.rss"}, Ini.Anlage_Einlesen(file, "Rollmaterial", 0))
            Assert.Empty(Ini.Anlage_Einlesen(file, "gleis", 0))
        End Using
    End Sub

    <Fact>
    Public Sub FromBase64_DecodesTheText()
        Assert.Equal("Hallo Welt", Ini.FromBase64("SGFsbG8gV2VsdA=="))
    End Sub

    <Fact>
    Public Sub GetAsci_GivesTheCodeOfTheFirstCharacter()
        Assert.Equal("65", Ini.GetAsci("Abc"))
    End Sub
End Class
