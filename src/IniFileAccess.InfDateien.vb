' Reads and writes the INI-style category files and model description files of a model library
' through the Windows profile-string calls, and updates names and paths in a SQLite model
' catalogue. Category files name their numbered sections after the section header in their first
' line. Several methods read that line, strip the brackets and the number suffix, then probe the
' numbered sections one by one until one is missing or matches. Model descriptions live in an .INI
' beside each .3DM file, found by swapping the extension. A model may sit under the resource
' folder or under the same folder with .unp appended; where a method reads both, the .unp one is
' read last and wins.
Imports System.IO
Imports System.Data.SQLite

Partial Public Class IniFileAccess

    ''' <summary>
    ''' Returns the path of Signale\Signale\Signal_unsichtbar.3dm, looking first under Pfad and then
    ''' under Pfad with .unp appended. When both exist the .unp path wins because it is assigned
    ''' last; when neither exists the result is Nothing.
    ''' </summary>
    Function DummyErmitteln(ByVal Pfad As String) As String

        Dim Dateiname As String
        Dateiname = Nothing

        If System.IO.File.Exists(Pfad + "\Signale\Signale\Signal_unsichtbar.3dm") Then
            Dateiname = Pfad + "\Signale\Signale\Signal_unsichtbar.3dm"
        End If
        If System.IO.File.Exists(Pfad + ".unp\Signale\Signale\Signal_unsichtbar.3dm") Then
            Dateiname = Pfad + ".unp\Signale\Signale\Signal_unsichtbar.3dm"
        End If
        Return Dateiname

    End Function
    ''' <summary>
    ''' True when DAMPFLOK89.3dm exists under Pfad.unp or under Pfad; the .unp folder is tried
    ''' first, and the second check runs only if that one failed.
    ''' </summary>
    Function ResourcenEntpakt(ByVal Pfad As String) As Boolean
        Dim ResEntpakt As Boolean = False
        If System.IO.File.Exists(Pfad + ".unp\Rollmaterial\Schiene\Lokomotiven\DAMPFLOK89.3dm") Then
            ResEntpakt = True
        End If
        If ResEntpakt = False Then


            If System.IO.File.Exists(Pfad + "\Rollmaterial\Schiene\Lokomotiven\DAMPFLOK89.3dm") Then
                ResEntpakt = True
            End If
        End If
        Return ResEntpakt
    End Function
    ' übersetzte Kategorien lesen
    Function INI_Einlesen(ByVal Suchpfad As String, Index1 As Integer, Version As Integer) As List(Of String)
        ' Builds the list from the TreeOrder section of index.ini in Suchpfad. Keys File00 through
        ' File300 are read in order, since Format with "00" gives File00 to File99 and then
        ' File100 to File300, so the list follows the key numbering.
        Dim Ergvorher As String
        Dim Erg As List(Of String) = New List(Of String)
        Dim Returnwert As Integer
        Dim Entry, EntryName As String
        Dim Key As String
        Dim result As String
        Dim Nummer As Integer

        ' Buffer for the profile reads. The call returns how many characters it copied and Left$
        ' keeps only those, so the padding spaces never reach the result; longer values are cut to
        ' at most 1023 characters.
        Dim Rückgabe As String = New String(" "c, 1024)
        Returnwert = 0
        Ergvorher = ""

        ' A missing folder yields an empty list; otherwise the last element is the index.ini path
        ' itself, after the file names.
        If (My.Computer.FileSystem.DirectoryExists(Suchpfad)) Then
            Ergvorher = Suchpfad + "\index.ini"
            For Nummer = 0 To 300
                Key = Format(Nummer, "00")
                Entry = "File" & Key
                EntryName = "TreeOrder"
                Returnwert = GetPrivateProfileString(EntryName, Entry, Nothing, Rückgabe, Rückgabe.Length, Ergvorher)
                ' The value is compared upper-cased, so EmptyLine.inf or sources.inf in any case
                ' are skipped, while the entry added keeps its original spelling. A missing key
                ' returns 0 characters, giving "" and no entry.
                result = UCase(Left$(Rückgabe, Returnwert))
                If result <> "EMPTYLINE.INF" And result <> "SOURCES.INF" And result <> "" Then
                    Erg.Add(Left$(Rückgabe, Returnwert))
                End If
            Next
            Erg.Add(Ergvorher)
        End If

        Return Erg

    End Function
    ''' <summary>
    ''' Passing Nothing as the value makes the profile write delete the key sKeyName from sSection
    ''' instead of writing it.
    ''' </summary>
    Public Sub EintragLoeschen(ByVal sSection As String, _
     ByVal sKeyName As String, _
     ByVal sIniFile As String)

        Dim lpString As String
        lpString = Nothing
        WritePrivateProfileString(sSection, sKeyName, lpString, sIniFile)

    End Sub
    ''' <summary>
    ''' With both key and value Nothing, the profile write removes the whole section sSection
    ''' together with all its keys.
    ''' </summary>
    Public Sub AbschnittLoeschen(ByVal sSection As String, _
         ByVal sIniFile As String)

        Dim lpKeyName As String
        Dim lpString As String
        lpKeyName = Nothing
        lpString = Nothing
        WritePrivateProfileString(sSection, lpKeyName, lpString, sIniFile)

    End Sub
    ' Überschrift aus Inf einlesen
    Function IniModellLesen_Beschreibung(ByVal Pfad As String) As String
        ' Reads six FileInfo keys from the .INI beside a model and joins them with the separator
        ' -##-, followed by the .INI path, seven fields in all. Example: with only Name_GER=Lok
        ' set, the result is Lok-##--##--##--##--##--##-C:\X\LOK.INI.
        Dim Erg1 As String
        Dim Returnwert As Integer
        Dim Entry As String
        Dim Rückgabe As String = New String(" "c, 1024)
        Dim Ergvorher As String = ""
        Dim DummyEingabe As String
        Dim Felder(5) As String
        Dim Trenner As String
        Trenner = "-##-"
        Returnwert = 0

        ' The whole path is upper-cased before the extension swap, so .3dm in any case matches.
        ' The returned path is therefore upper-case, and a path without .3DM keeps its text apart
        ' from case.
        Pfad = Replace(UCase(Pfad), ".3DM", ".INI")
        'Name_GER
        DummyEingabe = "FileInfo"
        Entry = "Name_GER"
        Returnwert = GetPrivateProfileString(DummyEingabe, Entry, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Felder(0) = Left$(Rückgabe, Returnwert)
        'Description_GER
        Entry = "FileInfo"
        DummyEingabe = "Description_GER"
        Returnwert = GetPrivateProfileString(Entry, DummyEingabe, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Felder(1) = Left$(Rückgabe, Returnwert)
        'PdfDoc_GER
        Entry = "FileInfo"
        DummyEingabe = "PdfDoc_GER"
        Returnwert = GetPrivateProfileString(Entry, DummyEingabe, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Felder(2) = Left$(Rückgabe, Returnwert)
        'Creator_Model
        Entry = "FileInfo"
        DummyEingabe = "Creator_Model"
        Returnwert = GetPrivateProfileString(Entry, DummyEingabe, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Felder(3) = Left$(Rückgabe, Returnwert)
        'Deployment_Start
        Entry = "FileInfo"
        DummyEingabe = "Deployment_Start"
        Returnwert = GetPrivateProfileString(Entry, DummyEingabe, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Felder(4) = Left$(Rückgabe, Returnwert)
        'Deployment_End
        Entry = "FileInfo"
        DummyEingabe = "Deployment_End"
        Returnwert = GetPrivateProfileString(Entry, DummyEingabe, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Felder(5) = Left$(Rückgabe, Returnwert)

        Erg1 = Felder(0) & Trenner & Felder(1) & Trenner & Felder(2) & Trenner & Felder(3) & Trenner & Felder(4) & Trenner & Felder(5) & Trenner & Pfad
        Return Erg1

    End Function
    Sub INF_Schreiben_Einzeln_Wert(ByVal SuchPfad As String, ByVal Key_Name As String, Eintrag_Name As String, ByVal Eintrag_Wert As String, ByVal Zahl As Boolean)
        Dim Text As String

        ' Numbers are written bare and other values are wrapped in double quotes. In this
        ' single-line If, both statements after Else belong to the Else branch.
        If Zahl = True Then WritePrivateProfileString(Key_Name, Eintrag_Name, Eintrag_Wert, SuchPfad) Else Text = Chr(34) + Eintrag_Wert + Chr(34) : WritePrivateProfileString(Key_Name, Eintrag_Name, Text, SuchPfad)

    End Sub
    ''' <summary>
    ''' Adds a new numbered sub-category section to a category file and returns its name, or "" when
    ''' sections 01 to 3000 all have a Name_GER value.
    ''' </summary>
    Function INF_Eintrag_Schreiben(ByVal INF_Datei_Pfad As String, INF_Datei As String, UnterKategorie As String, _TypeWert As String)


        Dim Datei As New StreamReader(INF_Datei_Pfad)

        Dim KeyDatei As String = Datei.ReadLine()       ' [Daten]     

        KeyDatei = Replace(KeyDatei, "[", "")
        KeyDatei = Replace(KeyDatei, "]", "")
        ' The first line must be the section header. After the brackets go, its last two
        ' characters, the number, are cut off: [Kat_00] becomes Kat_, and Kat_01, Kat_02 and so on
        ' are probed. A header shorter than two characters after stripping makes Left throw.
        KeyDatei = Left(KeyDatei, KeyDatei.Length - 2)      ' wieder entfernen

        Datei.Close()
        Datei.Dispose()
        Dim Erg As String = ""
        Dim Rückgabe As String = New String(" "c, 1024)
        Dim Returnwert As Integer
        Returnwert = 0
        Dim Key As String
        Dim EintragName As String
        Dim result As String

        For Nummer As Integer = 1 To 3000
            Key = Format(Nummer, "00")
            EintragName = KeyDatei & Key
            Returnwert = GetPrivateProfileString(EintragName, "Name_GER", Nothing, Rückgabe, Rückgabe.Length, INF_Datei_Pfad)
            result = Left$(Rückgabe, Returnwert)
            ' The first section whose Name_GER is missing or empty counts as free; a missing key
            ' reads as 0 characters.
            If result = "" Then
                Dim Text As String

                ' All four language names get the same quoted sub-category text. FilterSection
                ' stores the section's own name, which INF_ScanPath_Aktualisieren later searches
                ' for.
                Text = Chr(34) + UnterKategorie + Chr(34)
                WritePrivateProfileString(EintragName, "Name_ENG", Text, INF_Datei_Pfad)
                Text = Chr(34) + UnterKategorie + Chr(34)
                WritePrivateProfileString(EintragName, "Name_GER", Text, INF_Datei_Pfad)
                Text = Chr(34) + UnterKategorie + Chr(34)
                WritePrivateProfileString(EintragName, "Name_FRA", Text, INF_Datei_Pfad)
                Text = Chr(34) + UnterKategorie + Chr(34)
                WritePrivateProfileString(EintragName, "Name_POL", Text, INF_Datei_Pfad)
                Text = Chr(34) + EintragName + Chr(34)
                WritePrivateProfileString(EintragName, "FilterSection", Text, INF_Datei_Pfad)
                ' Types is written unquoted and only when a value is given.
                If _TypeWert <> "" Then WritePrivateProfileString(EintragName, "Types", _TypeWert, INF_Datei_Pfad)
                Erg = EintragName
                Exit For
            End If
        Next

        Return Erg

    End Function
    ''' <summary>
    ''' True if any running process name starts with EEP followed by Version; on a 64-bit system the
    ''' name must also contain x64. The match is by prefix: with Version 16, EEP16x64 matches on a
    ''' 64-bit system and EEP16 on a 32-bit one, and a name such as EEP160 also matches.
    ''' </summary>
    Function EEP_Check(ByVal Version As Integer) As Boolean
        Dim processes As Process() = Process.GetProcesses()

        Dim EEP As Boolean = False
        For Each p As Process In processes
            If Not System.Environment.Is64BitOperatingSystem Then
                If p.ProcessName.StartsWith("EEP") Then
                    If p.ProcessName.StartsWith("EEP" & Version) Then

                        EEP = True


                    End If
                End If
            End If
            If System.Environment.Is64BitOperatingSystem Then
                If p.ProcessName.StartsWith("EEP") And p.ProcessName.Contains("x64") Then
                    If p.ProcessName.StartsWith("EEP" & Version) Then

                        EEP = True


                    End If
                End If
            End If

        Next
        Return EEP
    End Function

    ''' <summary>
    ''' Rewrites the ScanPath1, ScanPath2 and following keys of the section whose FilterSection
    ''' equals the given value, taking the values from Liste in order.
    ''' </summary>
    Sub INF_ScanPath_Aktualisieren(ByVal INF_Datei_Pfad As String, Liste As List(Of String), FilterSection As String)

        Dim Rückgabe As String = New String(" "c, 1024)
        Dim Returnwert As Integer
        Returnwert = 0
        Dim Key As String
        Dim EintragName As String
        Dim result As String
        Dim AbschnittLaenge As Integer


        Dim Datei As New StreamReader(INF_Datei_Pfad)

        Dim KeyDatei As String = Datei.ReadLine()       ' [Daten]     

        KeyDatei = Replace(KeyDatei, "[", "")
        KeyDatei = Replace(KeyDatei, "]", "")
        Datei.Close()
        Datei.Dispose()
        AbschnittLaenge = KeyDatei.Length
        ' Same header handling as INF_Eintrag_Schreiben: the first line without brackets and
        ' without its last two characters gives the section prefix.
        KeyDatei = Left(KeyDatei, AbschnittLaenge - 2)      ' wieder entfernen

        result = ""
        EintragName = ""
        ' Looks in the sections Prefix00 to Prefix3000, the ones INF_Eintrag_Schreiben fills, for
        ' the one whose FilterSection equals the given value. The comparison is case-sensitive,
        ' and the quotes around the stored value are already removed. Without one nothing is
        ' written.
        For Key1 As Integer = 0 To 3000
            Key = Format(Key1, "00")
            EintragName = KeyDatei & Key
            Returnwert = GetPrivateProfileString(EintragName, "FilterSection", Nothing, Rückgabe, Rückgabe.Length, INF_Datei_Pfad)
            result = Left$(Rückgabe, Returnwert)
            If result = FilterSection Then Exit For
        Next
        ' If no section matched, result holds the value read from the last probed section, and the
        ' method leaves without writing.
        If result <> FilterSection Then Exit Sub
        ' Writes go to the section named by the FilterSection value rather than to EintragName;
        ' for sections made by INF_Eintrag_Schreiben these agree, because it stores each section's
        ' own name there. Liste needs the marker LEER within its first 100 items, or at least 100
        ' items, otherwise indexing past its end throws.
        For Key1 As Integer = 0 To 99
            If Liste(Key1) = "LEER" Then Exit For
            ' Each key is deleted and then written unquoted, with Liste(0) going to ScanPath1.
            ' With Liste = {A, B, LEER}, ScanPath1=A and ScanPath2=B are written and the loop
            ' stops.
            EintragLoeschen(result, "ScanPath" & (Key1 + 1), INF_Datei_Pfad)
            WritePrivateProfileString(result, "ScanPath" & (Key1 + 1), Liste(Key1), INF_Datei_Pfad)
        Next

    End Sub
    ''' <summary>
    ''' Writes Inhalt in double quotes as Description_GER of the FileInfo section in the .INI beside
    ''' the model. The path is upper-cased as in IniModellLesen_Beschreibung, and the returned text
    ''' is the constant Ok.
    ''' </summary>
    Function IniModellSchreiben_Beschreibung(ByVal INF_DateiPfad As String, Inhalt As String)


        Dim t As String
        INF_DateiPfad = Replace(UCase(INF_DateiPfad), ".3DM", ".INI")
        'Description_GER
        t = Chr(34) & Inhalt & Chr(34)
        WritePrivateProfileString("FileInfo", "Description_GER", t, INF_DateiPfad)
        Return "Ok"

    End Function
    ''' <summary>
    ''' Returns the Icon value from the header section of a category file.
    ''' </summary>
    Function INF_Icon_Lesen(ByVal Suchpfad As String, UeberschriftEintrag As String) As String
        Dim ergvorher As String = ""
        Dim Datei As StreamReader
        Dim Erg As String
        ' CDIn or CDOut at the end of the path is returned only when the file does not exist; for
        ' an existing file it is overwritten by the Icon value, which may be empty.
        If Suchpfad.EndsWith("CDIn") Then ergvorher = "CDIn"
        If Suchpfad.EndsWith("CDOut") Then ergvorher = "CDOut"
        Dim Returnwert As Integer

        If System.IO.File.Exists(Suchpfad) Then
            Dim Eingabe As String = ""
            Datei = New StreamReader(Suchpfad)

            Erg = Datei.ReadLine()       ' [Daten]     

            ' Here the header is used whole, number suffix included, as the section to read.
            Erg = Replace(Erg, "[", "")
            Erg = Replace(Erg, "]", "")
            Datei.Close()
            Datei.Dispose()
            Dim Rückgabe As String = New String(" "c, 1024)
            Returnwert = 0
            Returnwert = GetPrivateProfileString(Erg, "Icon", Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
            Eingabe = Left$(Rückgabe, Returnwert)
            ergvorher = Eingabe

        End If
        Return ergvorher

    End Function

    ''' <summary>
    ''' Moves a model file and its .INI from the .unp tree to the same place without .unp, and
    ''' returns whether the target model existed beforehand. The path is upper-cased first, so .unp
    ''' in any case is removed: C:\R.unp\Lok\A.3dm targets C:\R\LOK\A.3DM.
    ''' </summary>
    Function DateiVerschieben(ByVal DateiUNP As String) As Boolean
        Dim DateiVerschoben As Boolean = False
        Dim DateiResources As String = Replace(UCase(DateiUNP), ".UNP", "")
        Dim CreationTimeUNP As Date
        Dim CreationTimeResources As Date
        Dim DateiINI As String
        Dim DateiINIResources As String

        If System.IO.File.Exists(DateiResources) Then
            DateiVerschoben = True
        Else
            DateiVerschoben = False
        End If
        ' For a missing file GetCreationTime returns a fixed earliest date, so a missing target
        ' counts as older than the source and the model gets moved.
        CreationTimeUNP = System.IO.File.GetCreationTime(DateiUNP)
        CreationTimeResources = System.IO.File.GetCreationTime(DateiResources)
        DateiINI = Replace(UCase(DateiUNP), ".3DM", ".INI")
        DateiINIResources = Replace(UCase(DateiResources), ".3DM", ".INI")
        'ini-Datei
        If DateiVerschoben = True Then

            If Not IO.File.Exists(DateiINIResources) Then
                IO.File.Move(DateiINI, DateiINIResources)
            Else
                IO.File.Copy(DateiINI, DateiINIResources, True)
                IO.File.Delete(DateiINI)
            End If

            ' The model itself moves only when the target was created earlier than the source. A
            ' newer or equally old target stays, and the source .3DM is left in place.
            If System.DateTime.Compare(CreationTimeResources, CreationTimeUNP) < 0 Then
                If Not IO.File.Exists(DateiResources) Then
                    IO.File.Move(DateiUNP, DateiResources)
                Else
                    IO.File.Copy(DateiUNP, DateiResources, True)
                    IO.File.Delete(DateiUNP)
                End If

            End If
        Else

            If Not IO.File.Exists(DateiINIResources) Then
                IO.File.Move(DateiINI, DateiINIResources)
            Else
                IO.File.Copy(DateiINI, DateiINIResources, True)
                IO.File.Delete(DateiINI)
            End If

            If System.DateTime.Compare(CreationTimeResources, CreationTimeUNP) < 0 Then
                If Not IO.File.Exists(DateiResources) Then
                    IO.File.Move(DateiUNP, DateiResources)
                Else
                    IO.File.Copy(DateiUNP, DateiResources, True)
                    IO.File.Delete(DateiUNP)
                End If

            End If

        End If
        Return DateiVerschoben
    End Function
    ' übersetzte Kategorien lesen
    Function INF_Lesen(ByVal Suchpfad As String, ByVal Sprache As String) As List(Of String)

        ' Returns the display names of a category file in this order: an optional CDIn or CDOut
        ' marker, the header section's name, and the names of numbered sections from 1 upward
        ' until the first one without a name. The bare section prefix comes last.
        Dim ergvorher As String
        Dim Erg As List(Of String) = New List(Of String)

        Dim Returnwert As Integer
        Dim Entry As String
        Dim Entry1 As String
        Dim Rückgabe As String = New String(" "c, 1024)
        Returnwert = 0

        ergvorher = ""

        Dim Abschnitt As String = ""
        If Suchpfad.EndsWith("CDIn") Then Erg.Add("CDIn")
        If Suchpfad.EndsWith("CDOut") Then Erg.Add("CDOut")
        If System.IO.File.Exists(Suchpfad) Then

            Dim Datei As StreamReader = New StreamReader(Suchpfad)

            Abschnitt = Replace(Datei.ReadLine(), "[", "")         ' [Daten]     
            Abschnitt = Replace(Abschnitt, "]", "")
            Datei.Close()
            Datei.Dispose()
            ' Sprache DE selects Name_GER; any other value selects Name_ENG.
            If Sprache = "DE" Then
                Returnwert = GetPrivateProfileString(Abschnitt, "Name_GER", Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
            Else
                Returnwert = GetPrivateProfileString(Abschnitt, "Name_ENG", Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
            End If
            Erg.Add(Left$(Rückgabe, Returnwert))
            Dim AbschnittLaenge As Integer = Abschnitt.Length
            ' The creator_model.inf and creator_original.inf files use three-digit section numbers
            ' and a plain Name key for every language, so three characters are cut instead of two.
            ' Contains is case-sensitive, so only these lower-case names switch the format.
            If Suchpfad.Contains("creator_model.inf") Or Suchpfad.Contains("creator_original.inf") = True Then
                Abschnitt = Left(Abschnitt, AbschnittLaenge - 3)
            Else
                Abschnitt = Left(Abschnitt, AbschnittLaenge - 2)
            End If
            ' Example: with header [Kat_00] and Kat_01 and Kat_02 named, the list holds the header
            ' name, name 01, name 02, and then Kat_ once Kat_03 has no name. A key present with an
            ' empty value also ends the list.
            For Nummer As Integer = 1 To 3000
                If Suchpfad.Contains("creator_model.inf") Or Suchpfad.Contains("creator_original.inf") = True Then
                    ergvorher = Format(Nummer, "000")
                Else
                    ergvorher = Format(Nummer, "00")
                End If
                Entry = Abschnitt & ergvorher

                If Suchpfad.Contains("creator_model.inf") Or Suchpfad.Contains("creator_original.inf") = True Then
                    Entry1 = "Name"
                    Returnwert = GetPrivateProfileString(Entry, Entry1, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                Else
                    If Sprache = "DE" Then
                        Entry1 = "Name_GER"
                        Returnwert = GetPrivateProfileString(Entry, Entry1, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                    Else
                        Entry1 = "Name_ENG"
                        Returnwert = GetPrivateProfileString(Entry, Entry1, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                    End If

                End If
                ' The prefix added when the loop stops marks the end of the names; if all 3000
                ' sections have names it is not added.
                If Returnwert > 0 Then
                    Erg.Add(Left$(Rückgabe, Returnwert))
                Else
                    Erg.Add(Abschnitt)
                    Exit For
                End If
            Next



        End If

        Return Erg

    End Function
    ''' <summary>
    ''' Works like INF_Lesen, but after any CDIn or CDOut marker it adds the full header and its
    ''' first two underscore-separated parts before the names. The German check here is for de-DE
    ''' instead of DE.
    ''' </summary>
    Function INF_Lesen_Komplett(ByVal Suchpfad As String, ByVal Sprache As String) As List(Of String)
        Dim ergvorher As String
        Dim Erg As List(Of String) = New List(Of String)

        Dim Returnwert As Integer
        Dim Entry As String
        Dim Entry1 As String
        Dim Rückgabe As String = New String(" "c, 1024)
        Returnwert = 0

        ergvorher = ""

        Dim Abschnitt As String = ""
        Dim myArray As String()
        If Suchpfad.EndsWith("CDIn") Then Erg.Add("CDIn")
        If Suchpfad.EndsWith("CDOut") Then Erg.Add("CDOut")
        If System.IO.File.Exists(Suchpfad) Then

            Dim Datei As StreamReader = New StreamReader(Suchpfad)

            Abschnitt = Replace(Datei.ReadLine(), "[", "")         ' [Daten]     
            Abschnitt = Replace(Abschnitt, "]", "")
            ' Example: Kat_00 gives Kat_00, Kat and 00. A header without an underscore makes
            ' myArray(1) throw, and parts beyond the second are dropped.
            myArray = Split(Abschnitt, "_")

            Datei.Close()
            Datei.Dispose()
            Erg.Add(Abschnitt)
            Erg.Add(myArray(0))
            Erg.Add(myArray(1))
            If Sprache = "de-DE" Then
                Returnwert = GetPrivateProfileString(Abschnitt, "Name_GER", Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
            Else
                Returnwert = GetPrivateProfileString(Abschnitt, "Name_ENG", Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
            End If
            Erg.Add(Left$(Rückgabe, Returnwert))
            Dim AbschnittLaenge As Integer = Abschnitt.Length
            If Suchpfad.Contains("creator_model.inf") Or Suchpfad.Contains("creator_original.inf") = True Then
                Abschnitt = Left(Abschnitt, AbschnittLaenge - 3)
            Else
                Abschnitt = Left(Abschnitt, AbschnittLaenge - 2)
            End If


            For Nummer As Integer = 1 To 3000
                If Suchpfad.Contains("creator_model.inf") Or Suchpfad.Contains("creator_original.inf") = True Then
                    ergvorher = Format(Nummer, "000")
                Else
                    ergvorher = Format(Nummer, "00")
                End If

                Entry = Abschnitt & ergvorher


                If Suchpfad.Contains("creator_model.inf") Or Suchpfad.Contains("creator_original.inf") = True Then
                    Entry1 = "Name"
                    Returnwert = GetPrivateProfileString(Entry, Entry1, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                Else
                    If Sprache = "de-DE" Then
                        Entry1 = "Name_GER"
                        Returnwert = GetPrivateProfileString(Entry, Entry1, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                    Else
                        Entry1 = "Name_ENG"
                        Returnwert = GetPrivateProfileString(Entry, Entry1, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                    End If

                End If
                If Returnwert > 0 Then
                    Erg.Add(Left$(Rückgabe, Returnwert))
                Else
                    Erg.Add(Abschnitt)
                    Exit For
                End If
            Next


        End If

        Return Erg

    End Function

    ' Lesen der einzelnen CE-INF-Dateien
    Function INF_Lesen_Einzelnen_Wert(ByVal Suchpfad As String, Schluessel_Nr As Integer, Key_Name As String, Eintrag_Name As String, Header As Boolean) As List(Of String)

        ' With Header True, only the header split at its last underscore is returned. Otherwise
        ' Eintrag_Name is read from the section Key_Name plus a two-digit Schluessel_Nr. A missing
        ' file gives an empty list.
        Dim ergvorher As String
        Dim Erg As List(Of String) = New List(Of String)

        Dim Returnwert As Integer
        Dim Rückgabe As String = New String(" "c, 1024)
        Returnwert = 0

        ergvorher = ""

        Dim Abschnitt As String = ""

        If System.IO.File.Exists(Suchpfad) Then

            If Header = True Then
                Dim Datei As StreamReader = New StreamReader(Suchpfad)
                Abschnitt = Replace(Datei.ReadLine(), "[", "")         ' [Daten]     
                Abschnitt = Replace(Abschnitt, "]", "")

                Datei.Close()
                Datei.Dispose()
                ' Example: Kat_Lok_00 gives Kat_Lok_00, Kat_Lok_ with the underscore kept, and 00.
                ' Without an underscore InStrRev returns 0, so Links is empty and Rechts is the
                ' whole header.
                Dim Trennstelle As Integer = InStrRev(Abschnitt, "_")
                Dim Links As String
                Dim Rechts As String
                Links = Left(Abschnitt, Trennstelle)
                Rechts = Mid(Abschnitt, Trennstelle + 1)

                Erg.Add(Abschnitt)
                Erg.Add(Links)
                Erg.Add(Rechts)
                Return Erg

            End If
            ' Numbers below 10 get a leading zero, so 5 becomes 05; 100 and above keep all their
            ' digits.
            ergvorher = Format(Schluessel_Nr, "00")


            If Not (Eintrag_Name.Contains("ScanPath")) Then
                Dim EintragAbschnitt As String
                Dim EintragSchluessel As String
                EintragAbschnitt = Key_Name + ergvorher
                EintragSchluessel = Nothing
                Returnwert = GetPrivateProfileString(EintragAbschnitt, Eintrag_Name, EintragSchluessel, Rückgabe, Rückgabe.Length, Suchpfad)
                Dim LesenWert1 As String()
                Dim LesenWert2 As String
                ' The value is split on commas without trimming, so "1, 2" yields 1 and " 2". A
                ' missing key still yields one empty element, because Split of an empty string
                ' returns a single empty item.
                LesenWert1 = Split(Left(Rückgabe, Returnwert), ",")
                For Each LesenWert2 In LesenWert1
                    Erg.Add(LesenWert2)
                Next
            Else
                ' A name containing ScanPath is read as a numbered list of keys Eintrag_Name1 to
                ' Eintrag_Name30. Empty or missing keys are skipped, so a gap does not stop the
                ' read.
                For Nummer As Integer = 1 To 30
                    Dim EintragAbschnitt As String
                    Dim EintragSchluessel As String
                    EintragAbschnitt = Key_Name + ergvorher
                    EintragSchluessel = Eintrag_Name & Nummer
                    Returnwert = GetPrivateProfileString(EintragAbschnitt, EintragSchluessel, Nothing, Rückgabe, Rückgabe.Length, Suchpfad)
                    If Returnwert > 0 Then
                        Erg.Add(Left$(Rückgabe, Returnwert))
                    End If

                Next
            End If


        End If

        Return Erg

    End Function
    Function FromBase64(ByVal sText As String) As String
        ' Invalid Base64 makes Convert.FromBase64String throw FormatException; the bytes are
        ' turned into text with the system's default encoding.
        Dim theBytes As Byte() = System.Convert.FromBase64String(sText)
        Return System.Text.Encoding.Default.GetString(theBytes)
    End Function

    ''' <summary>
    ''' Renames catalogue rows in Models.db under Categories whose name or path holds ü or °. The
    ''' new sName is taken from the Name_Ger entry of the model's .INI under ResourcenPfad or
    ''' ResourcenPfad.unp.
    ''' </summary>
    Public Sub UmlauteUmbenennen(ByVal Categories As String, ByVal ResourcenPfad As String)
        Dim DB_Connection As SQLiteConnection = New SQLiteConnection
        Dim DB_Command As SQLiteCommand = New SQLiteCommand
        Dim DB_Daten As SQLiteDataReader
        Dim DatenSQL As String
        Dim ListNeu As List(Of String)
        Dim IniName As String

        DB_Connection.ConnectionString = "Data Source=" + Categories + "\Models.db;useutf16encoding = True"
        DB_Connection.Open()

        DB_Command = DB_Connection.CreateCommand()

        DB_Command.CommandText = "SELECT sName, sPath FROM DB_KAT "
        DB_Daten = DB_Command.ExecuteReader()

        ' All rows are copied into a list and the reader is closed before any UPDATE runs on the
        ' same command and connection.
        ListNeu = New List(Of String)
        While DB_Daten.Read


            ListNeu.Add(DB_Daten(0).ToString() + "--##--" + DB_Daten(1).ToString())


        End While
        DB_Daten.Close()
        Dim MD As String()
        Dim Name As String
        Dim GelesenerPfad As String
        Dim Zeilenpfad As String
        For Each Name In ListNeu
            ' Name holds sName and sPath joined by --##--, so this test matches ü or ° in either
            ' one.
            If Name.Contains("ü") Or Name.Contains("°") Then
                MD = Split(Name, "--##--")
                ' The path the row holds; the name update finds the row by it.
                Zeilenpfad = MD(1)
                DatenSQL = Nothing
                ' For _HD(GK3) rows the stored path is repaired: sbPfad gets the upper-cased .INI
                ' path, and the two-character sequence Ã¼ in sPath becomes ü.
                If MD(0).Contains("_HD(GK3)") Then
                    GelesenerPfad = MD(1)
                    IniName = Replace(UCase(MD(1)), ".3DM", ".INI")
                    MD(1) = Replace(MD(1), "Ã¼", "ü")
                    If System.IO.File.Exists(ResourcenPfad + MD(1)) Then
                        DatenSQL = IniModellLesen(ResourcenPfad + MD(1))
                    End If
                    If System.IO.File.Exists(ResourcenPfad + ".unp" + MD(1)) Then
                        DatenSQL = IniModellLesen(ResourcenPfad + ".unp" + MD(1))
                    End If
                    DB_Command.CommandText = "UPDATE DB_KAT SET sbPfad = @Wert WHERE sPath LIKE @Pfad"
                    DB_Command.Parameters.Clear()
                    ' IniName comes from the path as read, before the umlaut replacement. The row is
                    ' found by its stored path, so sbPfad is set before sPath changes.
                    DB_Command.Parameters.AddWithValue("@Wert", IniName)
                    DB_Command.Parameters.AddWithValue("@Pfad", GelesenerPfad)
                    DB_Command.ExecuteNonQuery()
                    DB_Command.CommandText = "UPDATE DB_KAT SET sPath = @Wert WHERE sPath LIKE @Pfad"
                    DB_Command.Parameters.Clear()
                    DB_Command.Parameters.AddWithValue("@Wert", MD(1))
                    DB_Command.Parameters.AddWithValue("@Pfad", GelesenerPfad)
                    DB_Command.ExecuteNonQuery()
                    ' From here on the row is found by its new sPath. MD(1) goes back to the path
                    ' as read, so the checks below look for the model files under the old
                    ' spelling.
                    Zeilenpfad = MD(1)
                    MD(1) = GelesenerPfad
                End If


                ' A file found here replaces any name read in the branch above, and the .unp copy
                ' wins over the plain one.
                If System.IO.File.Exists(ResourcenPfad + MD(1)) Then
                    DatenSQL = IniModellLesen(ResourcenPfad + MD(1))
                End If
                If System.IO.File.Exists(ResourcenPfad + ".unp" + MD(1)) Then
                    DatenSQL = IniModellLesen(ResourcenPfad + ".unp" + MD(1))
                End If
                ' In VB, comparing a string with Nothing treats Nothing as empty, so an empty
                ' Name_Ger leaves sName unchanged.
                If DatenSQL <> Nothing Then
                    DB_Command.CommandText = "UPDATE DB_KAT SET sName = @Wert WHERE sPath LIKE @Pfad"
                    DB_Command.Parameters.Clear()
                    DB_Command.Parameters.AddWithValue("@Wert", DatenSQL)
                    DB_Command.Parameters.AddWithValue("@Pfad", Zeilenpfad)
                    DB_Command.ExecuteNonQuery()

                End If

            End If
        Next


        DB_Connection.Close()
        DB_Command.Dispose()
        DB_Connection.Dispose()
    End Sub

    ''' <summary>
    ''' Returns Name_Ger from FileInfo in the .INI beside the model, or an empty string if the key
    ''' is missing. The profile key lookup ignores case, so it finds the Name_GER key that the other
    ''' methods use.
    ''' </summary>
    Private Function IniModellLesen(ByVal Pfad As String) As String
        Dim Erg As String = ""
        Dim Returnwert As Integer


        Dim Entry As String
        Dim Rückgabe As String = New String(" "c, 1024)
        Dim Abschnitt As String
        Returnwert = 0

        Pfad = Replace(UCase(Pfad), ".3DM", ".INI")
        'Name_GER
        Abschnitt = "FileInfo"
        Entry = "Name_Ger"
        Returnwert = GetPrivateProfileString(Abschnitt, Entry, Nothing, Rückgabe, Rückgabe.Length, Pfad)
        Erg = Left$(Rückgabe, Returnwert)

        Return Erg
    End Function

End Class
