''' <summary>The category files (*.inf) and index.ini, through the profile API stand-in.</summary>
Public Class CategoryTests
    ''' <summary>
    ''' xUnit builds a new instance of the test class for each Fact, so every test starts with its
    ''' own IniFileAccess and its own Folder.
    ''' </summary>
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    ''' <summary>
    ''' Shared fixture: the header Trucks_00 has both names and Icon=5, and subsections 01 and 02
    ''' follow. Trucks_03 is absent, so Trucks_04 lies past a gap. Trucks_01 has Types and ScanPath1
    ''' and ScanPath3 but no ScanPath2. Trucks_02 has neither Types nor scan paths.
    ''' </summary>
    Private Shared ReadOnly Trucks As String() = {
        "[Trucks_00]", "Name_ENG=""Trucks""", "Name_GER=""Lastwagen""", "Icon=5",
        "[Trucks_01]", "Name_ENG=""Tipper""", "Name_GER=""Kipper""", "FilterSection=""Trucks_01""", "Types=24,25",
        "ScanPath1=""\Fahrzeuge\Kipper""", "ScanPath3=""\Fahrzeuge\Muldenkipper""",
        "[Trucks_02]", "Name_ENG=""Tanker""", "Name_GER=""Tankwagen""", "FilterSection=""Trucks_02""",
        "[Trucks_04]", "Name_GER=""Hinter der Luecke"""}

    <Fact>
    Public Sub INF_Lesen_ListsHeaderAndSubsectionsUpToTheFirstGapThenTheStem()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", Trucks)
            ' With "DE" the Name_GER values are taken. The walk stops at the missing Trucks_03, so
            ' "Hinter der Luecke" never appears, and the stem "Trucks_" closes the list.
            Assert.Equal({"Lastwagen", "Kipper", "Tankwagen", "Trucks_"}, Ini.INF_Lesen(file, "DE"))
            ' With "de-DE" this reader takes the Name_ENG values instead.
            Assert.Equal({"Trucks", "Tipper", "Tanker", "Trucks_"}, Ini.INF_Lesen(file, "de-DE"))
            ' For a path ending in CDIn the result is only that last segment, not names read from
            ' a file.
            Assert.Equal({"CDIn"}, Ini.INF_Lesen(dir.Path & "\CDIn", "DE"))
        End Using
    End Sub

    <Fact>
    Public Sub INF_Lesen_Komplett_SplitsTheHeaderAndTakesGermanOnlyForDeDE()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", Trucks)
            ' The result opens with the header section name split into stem and number ("Trucks",
            ' "00"). Here "de-DE" selects the German names and "DE" the English ones, the reverse
            ' of INF_Lesen above.
            Assert.Equal({"Trucks_00", "Trucks", "00", "Lastwagen", "Kipper", "Tankwagen", "Trucks_"}, Ini.INF_Lesen_Komplett(file, "de-DE"))
            Assert.Equal({"Trucks_00", "Trucks", "00", "Trucks", "Tipper", "Tanker", "Trucks_"}, Ini.INF_Lesen_Komplett(file, "DE"))
        End Using
    End Sub

    <Fact>
    Public Sub CreatorFiles_AreNumberedWithThreeDigitsAndReadByName()
        Using dir As New Folder
            ' Creator sections are numbered with three digits from 000. The subsections carry a
            ' plain Name key with no language suffix.
            Dim lines = {"[Creator_000]", "Name_GER=""Ersteller""", "Name_ENG=""Creators""", "[Creator_001]", "Name=""Anna""", "[Creator_002]", "Name=""Bert"""}
            Assert.Equal({"Ersteller", "Anna", "Bert", "Creator_"}, Ini.INF_Lesen(dir.Write("creator_model.inf", lines), "DE"))
            ' The header splits into "Creator" and "000", and "en-US" picks Name_ENG for the
            ' header while the plain names are unchanged.
            Assert.Equal({"Creator_000", "Creator", "000", "Creators", "Anna", "Bert", "Creator_"}, Ini.INF_Lesen_Komplett(dir.Write("creator_original.inf", lines), "en-US"))
        End Using
    End Sub

    <Fact>
    Public Sub INF_Lesen_Einzelnen_Wert_SplitsHeaderValuesAndScanPaths()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", Trucks)
            ' Index 0 with the header flag gives the header section name, then the stem with its
            ' underscore kept, then "00".
            Assert.Equal({"Trucks_00", "Trucks_", "00"}, Ini.INF_Lesen_Einzelnen_Wert(file, 0, "", "", True))
            ' Index 1 reads Trucks_01 and splits its Types value "24,25" at the comma.
            Assert.Equal({"24", "25"}, Ini.INF_Lesen_Einzelnen_Wert(file, 1, "Trucks_", "Types", False))
            ' Trucks_02 has no Types key, so the result is one empty string rather than an empty
            ' array.
            Assert.Equal({""}, Ini.INF_Lesen_Einzelnen_Wert(file, 2, "Trucks_", "Types", False))
            ' ScanPath2 is missing and skipped.
            Assert.Equal({"\Fahrzeuge\Kipper", "\Fahrzeuge\Muldenkipper"}, Ini.INF_Lesen_Einzelnen_Wert(file, 1, "Trucks_", "ScanPath", False))
        End Using
    End Sub

    <Fact>
    Public Sub INF_Icon_Lesen_ReadsTheHeaderIconOrTheCdMarker()
        Using dir As New Folder
            Assert.Equal("5", Ini.INF_Icon_Lesen(dir.Write("Trucks.inf", Trucks), ""))
            ' As with CDIn, the CDOut path yields its own last segment.
            Assert.Equal("CDOut", Ini.INF_Icon_Lesen(dir.Path & "\CDOut", ""))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderLesen_AddsTheStemOnlyWhenSubsectionOneExists()
        Using dir As New Folder
            ' Trucks_01 exists, so the stem is joined to the German header name with "-#-".
            Assert.Equal("Lastwagen-#-Trucks_", Ini.HeaderLesen(dir.Write("Trucks.inf", Trucks)))
            ' Busse has only _02 after its header, and a later subsection does not count, so the
            ' name stands alone.
            Assert.Equal("Busse", Ini.HeaderLesen(dir.Write("Busse.inf", "[Busse_00]", "Name_GER=""Busse""", "[Busse_02]", "Name_GER=""Reisebus""")))
        End Using
    End Sub

    <Fact>
    Public Sub INF_Schreiben_Einzeln_Wert_QuotesTextAndWritesNumbersBare()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", "[Trucks_00]", "Name_GER=""Lastwagen""", "", "[Trucks_01]", "Icon=1")
            ' A text value is written in quotes, so its leading and trailing spaces survive;
            ' reading it back at the end returns " LKW " intact.
            Ini.INF_Schreiben_Einzeln_Wert(file, "Trucks_00", "Name_GER", " LKW ", False)
            ' With the number flag the value is written bare. The new key lands inside Trucks_00,
            ' before the blank line that ends that section.
            Ini.INF_Schreiben_Einzeln_Wert(file, "Trucks_00", "Icon", "7", True)
            ' A missing section is appended at the end of the file, directly after Trucks_01's
            ' last key with no blank line.
            Ini.INF_Schreiben_Einzeln_Wert(file, "Trucks_05", "Name_GER", "Neu", False)
            Assert.Equal({"[Trucks_00]", "Name_GER="" LKW """, "Icon=7", "", "[Trucks_01]", "Icon=1", "[Trucks_05]", "Name_GER=""Neu"""}, IO.File.ReadAllLines(file))
            Assert.Equal(" LKW ", Ini.INI_Eintrag_Lesen(file, "Trucks_00", "Name_GER"))
        End Using
    End Sub

    <Fact>
    Public Sub INF_Eintrag_Schreiben_FillsTheFirstSectionWithoutGermanName()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", Trucks)
            ' Trucks_01 and _02 have Name_GER and _03 does not exist, so _03 is the first section
            ' without a German name.
            Assert.Equal("Trucks_03", Ini.INF_Eintrag_Schreiben(file, "Trucks.inf", "Pritsche", "31"))
            ' The entry opens with the name, the filter section (its own section name), and the
            ' type "31".
            Assert.Equal({"Pritsche", "Trucks_03", "31"}, Ini.ScanPath(file, "Trucks_03").Take(3))
            ' The same name is written under Name_POL as well.
            Assert.Equal("Pritsche", Ini.INI_Eintrag_Lesen(file, "Trucks_03", "Name_POL"))
            ' Without a type no Types key is written.
            Assert.Equal("Trucks_05", Ini.INF_Eintrag_Schreiben(file, "Trucks.inf", "Silo", ""))
            Assert.DoesNotContain(IO.File.ReadAllLines(file).SkipWhile(Function(l) l <> "[Trucks_05]"), Function(l) l.StartsWith("Types"))
        End Using
    End Sub

    <Fact>
    Public Sub INF_ScanPath_Aktualisieren_WritesTheListUpToLeerIntoTheMatchingSection()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", Trucks)
            ' "LEER" ends the list, so "\C" after it is never written.
            Ini.INF_ScanPath_Aktualisieren(file, New List(Of String) From {"\A", "\B", "LEER", "\C"}, "Trucks_02")
            Assert.Equal({"\A", "\B"}, Ini.INF_Lesen_Einzelnen_Wert(file, 2, "Trucks_", "ScanPath", False))
            ' Only the section named in the call changes; Trucks_01 keeps its scan paths.
            Assert.Equal({"\Fahrzeuge\Kipper", "\Fahrzeuge\Muldenkipper"}, Ini.INF_Lesen_Einzelnen_Wert(file, 1, "Trucks_", "ScanPath", False))
        End Using
    End Sub

    <Fact>
    Public Sub INF_Eintrag_Aendern_RenamesTheHeaderOrEverySubsectionOfThatName()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", "[Trucks_00]", "Name_GER=""Lastwagen""", "[Trucks_01]", "Name_ENG=""Tipper""", "[Trucks_02]", "Name_ENG=""Tanker""", "[Trucks_03]", "Name_ENG=""Tipper""")
            ' Index 1 renames the header, writes Name_GER for "de-DE", and returns an empty
            ' string.
            Assert.Equal("", Ini.INF_Eintrag_Aendern(file, "Trucks.inf", "LKW", 1, "", "de-DE"))
            Assert.Equal("LKW", Ini.INI_Eintrag_Lesen(file, "Trucks_00", "Name_GER"))
            ' Index 2 with "en" renames Name_ENG in every subsection named "Tipper". Both _01 and
            ' _03 match, and the returned section is _03.
            Assert.Equal("Trucks_03", Ini.INF_Eintrag_Aendern(file, "Trucks.inf", "Dumper", 2, "Tipper", "en"))
            Assert.Equal({"Dumper", "Tanker", "Dumper"}, {1, 2, 3}.Select(Function(i) Ini.INI_Eintrag_Lesen(file, "Trucks_0" & i, "Name_ENG")))
        End Using
    End Sub

    <Fact>
    Public Sub UmlautNames_AreReadFoundAndWrittenInWindows1252()
        Using dir As New Folder
            ' These values are unquoted and contain non-ASCII letters.
            Dim file = dir.Write("Gueter.inf", "[Gueter_00]", "Name_GER=Güterzüge", "[Gueter_01]", "Name_GER=Kühlwagen")
            Assert.Equal({"Güterzüge", "Kühlwagen", "Gueter_"}, Ini.INF_Lesen(file, "DE"))
            Assert.Equal("Güterzüge-#-Gueter_", Ini.HeaderLesen(file))
            ' Finding the subsection by its old name also works for a non-ASCII name.
            Assert.Equal("Gueter_01", Ini.INF_Eintrag_Aendern(file, "Gueter.inf", "Kühlwagen groß", 2, "Kühlwagen", "de-DE"))
            Ini.INF_Schreiben_Einzeln_Wert(file, "Gueter_00", "Name_GER", "Weiß", False)
            Assert.Equal("Weiß", Ini.INI_Eintrag_Lesen(file, "Gueter_00", "Name_GER"))
            ' Decoded as code page 1252, the file holds both rewritten values, now in quotes.
            Assert.Equal({"[Gueter_00]", "Name_GER=""Weiß""", "[Gueter_01]", "Name_GER=""Kühlwagen groß"""}, IO.File.ReadAllLines(file, Text.Encoding.GetEncoding(1252)))
            ' 0xDF is ß as a single byte in Windows-1252, so the text was not written as UTF-8.
            Assert.Contains(CByte(&HDF), IO.File.ReadAllBytes(file))
        End Using
    End Sub

    <Fact>
    Public Sub HeaderSchreiben_WritesTheFourNamesAndIconIntoTheHeaderSection()
        Using dir As New Folder
            Dim file = IO.Path.Combine(dir.Path, "Busse.inf")
            ' The file does not exist yet; the header section is created with all four names set
            ' to the given text and Icon=3.
            Ini.HeaderSchreiben("Busse.inf", file, "Busse")
            Assert.Equal({"[Busse_00]", "Name_ENG=""Busse""", "Name_GER=""Busse""", "Name_FRA=""Busse""", "Name_POL=""Busse""", "Icon=3"}, IO.File.ReadAllLines(file))
        End Using
    End Sub

    <Fact>
    Public Sub INI_Schreiben_AddsTheFileAfterTheHighestUsedNumber()
        Using dir As New Folder
            Dim index = dir.Write("index.ini", "[TreeOrder]", "File00=""Trucks.inf""", "File01=""Busse.inf""", "File04=""Bahn.inf""")
            ' Existing numbers are 00, 01 and 04. The new file goes one past the highest, to
            ' File05, rather than into the gap at 02.
            Ini.INI_Schreiben("", "Schiffe.inf", index)
            Assert.Equal("Schiffe.inf", Ini.INI_Eintrag_Lesen(index, "TreeOrder", "File05"))
            Dim empty = IO.Path.Combine(dir.Path, "new.ini")
            ' For an index file that does not exist, the first entry is File00.
            Ini.INI_Schreiben("", "Erste.inf", empty)
            Assert.Equal("Erste.inf", Ini.INI_Eintrag_Lesen(empty, "TreeOrder", "File00"))
        End Using
    End Sub

    <Fact>
    Public Sub EintragSchreibenNeu_FillsTheFirstFreeSubsectionWithItsScanPaths()
        Using dir As New Folder
            Dim file = dir.Write("Trucks.inf", Trucks)
            Assert.Equal("Trucks_03", Ini.EintragSchreibenNeu(file, "Trucks.inf", "Pritsche", "\P1", "\P2", "", "", "", "\P6"))
            Dim entry = Ini.ScanPath(file, "Trucks_03")
            ' The six path arguments keep their order, empty ones included, and the slots after
            ' them are empty.
            Assert.Equal({"Pritsche", "Trucks_03", "24", "\P1", "\P2", "", "", "", "\P6", ""}, entry.Take(10))
            ' 23 = name, filter section, types, and 20 scan-path slots.
            Assert.Equal(23, entry.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ScanPath_GivesNameFilterTypesAndTwentyScanPaths()
        Using dir As New Folder
            Dim entry = Ini.ScanPath(dir.Write("Trucks.inf", Trucks), "Trucks_01")
            ' Types stays unsplit here. The missing ScanPath2 takes its slot as an empty string,
            ' so ScanPath3 sits in the third path slot.
            Assert.Equal({"Kipper", "Trucks_01", "24,25", "\Fahrzeuge\Kipper", "", "\Fahrzeuge\Muldenkipper"}, entry.Take(6))
            ' The 17 empty strings fill the remaining path slots up to 20.
            Assert.Equal(Enumerable.Repeat("", 17), entry.Skip(6))
        End Using
    End Sub

    <Fact>
    Public Sub INI_Neue_Modelle_Lesen_ListsEachCategoryNumberWithItsFilesUpToAGap()
        Using dir As New Folder
            ' Categorie7 skips File0003. [Andere] is not a Categorie section.
            Dim file = dir.Write("neu.ini", "[Categorie7]", "File0001=a.3dm", "File0002=b.3dm", "File0004=d.3dm",
                                 "[Andere]", "File0001=x.3dm", "[Categorie12]", "File0001=c.3dm")
            ' Each category number comes from its section name and is followed by its files up to
            ' the first gap, so d.3dm and x.3dm are left out.
            Assert.Equal({"7", "a.3dm", "b.3dm", "12", "c.3dm"}, Ini.INI_Neue_Modelle_Lesen(file))
            ' A missing file gives an empty result rather than an exception.
            Assert.Empty(Ini.INI_Neue_Modelle_Lesen(dir.Path & "/fehlt.ini"))
        End Using
    End Sub

    <Fact>
    Public Sub KonLesen_ReadsNamesWithThreeDigitNumbersUpToTheFirstGap()
        Using dir As New Folder
            Dim file = dir.Write("kon.inf", "[Kon_001]", "Name=""Rot""", "[Kon_002]", "Name=""Gruen""", "[Kon_004]", "Name=""Blau""")
            ' Numbering starts at 001 and stops at the missing 003, so "Blau" is not read.
            Assert.Equal({"Rot", "Gruen"}, Ini.KonLesen(file))
        End Using
    End Sub
End Class
