' Reads and writes category and model metadata in INI-style files through the
' GetPrivateProfileString and WritePrivateProfileString calls. A StreamReader is used only to
' fetch a file's first line or its section headers. Category files are numbered sections built
' from that first header: dropping its last two characters gives a prefix, the suffix "00"
' addresses the main category and "01" onward address the subcategories. HeaderSchreiben and
' EintragSchreibenNeu write those sections, and HeaderLesen, INF_Eintrag_Aendern and ScanPath read
' them back; INI_Schreiben appends a category file to a TreeOrder list. Model data sits in a
' FileInfo section of the .INI file whose path is the .3DM path with its extension swapped.
Imports System.IO

Partial Public Class IniFileAccess

    ''' <summary>
    ''' Returns the main category name, with "-#-" and the section prefix appended when subcategory
    ''' 01 has a name. For example, a first line "[Kat_00]" with Name_GER=Auto and a named Kat_01
    ''' gives "Auto-#-Kat_", and with no Kat_01 it gives "Auto".
    ''' </summary>
    Public Function HeaderLesen(ByVal Suchpfad As String) As String
        Dim Rückgabe As String
        Rückgabe = ""
        Dim Trenner As String
        Trenner = "-#-"

        Dim IniGanz As String
        Dim IniKategorie As String
        Dim WertStelle As Integer
        Dim Abschnitt As String
        Abschnitt = ""
        IniKategorie = ""
        Dim Unterkategorien(30) As String
        Dim i As Integer

        ' Only the first line is needed; it must be the bracketed header of the main category
        ' section, because every later section name is derived from it.
        Dim lesen As New StreamReader(Suchpfad)

        Abschnitt = lesen.ReadLine
        Abschnitt = Replace(Abschnitt, "[", "")
        Abschnitt = Replace(Abschnitt, "]", "")
        lesen.Close()
        lesen.Dispose()

        ' Buffer of 1024 spaces that each profile read fills. Only the first WertStelle characters
        ' are kept, so text left over from an earlier, longer value is ignored.
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0

        Dim IniKategorieText As String = "Name_GER"
        ' The header section is looked up under its full name, before it is cut down to the prefix
        ' below.
        WertStelle = GetPrivateProfileString(Abschnitt, IniKategorieText, Nothing, IniGanz, IniGanz.Length, Suchpfad)
        Dim Hauptkategorie As String
        Hauptkategorie = Left(IniGanz, WertStelle)
        Dim AbschnittLaenge As Integer
        AbschnittLaenge = Abschnitt.Length
        ' Drops the two-digit suffix, so "Kat_00" becomes "Kat_". A header shorter than two
        ' characters makes Left fail on a negative length.
        Abschnitt = Left(Abschnitt, AbschnittLaenge - 2)
        Dim SchleifenZahl As String
        ' Reads Name_Ger from subcategory sections 01 to 30 into slots 0 to 29. A missing key
        ' gives a count of 0 and so an empty slot.
        For i = 1 To 30 Step 1
            SchleifenZahl = Format(i, "00")
            IniKategorie = Abschnitt & SchleifenZahl
            IniKategorieText = "Name_Ger"
            WertStelle = GetPrivateProfileString(IniKategorie, IniKategorieText, Nothing, IniGanz, IniGanz.Length, Suchpfad)
            Unterkategorien(i - 1) = Left(IniGanz, WertStelle)
        Next

        ' Only slot 0, that is section 01, decides the result; names in later slots do not change
        ' it.
        If Unterkategorien(0) <> "" Then
            Rückgabe = Hauptkategorie & Trenner & Abschnitt
        Else
            Rückgabe = Hauptkategorie
        End If
        Return Rückgabe
    End Function
    ''' <summary>
    ''' Renames the main category (IniEbene 1) or every subcategory whose current name equals
    ''' AlterWert (IniEbene 2). It works in German when Sprache is "de-DE" and in English otherwise.
    ''' The return value is the last renamed subcategory section, or "" for level 1, for no match
    ''' and for any other level.
    ''' </summary>
    Public Function INF_Eintrag_Aendern(ByVal INF_DateiPfad As String, ByVal INF_Datei As String, ByVal NeuerWert As String, ByVal IniEbene As Integer, ByVal AlterWert As String, ByVal Sprache As String) As String

        Dim IniStream As StreamReader = New StreamReader(INF_DateiPfad)
        Dim Abschnitt As String = IniStream.ReadLine
        Dim AbschnittLaenge As Integer
        Dim IniKategorieText As String
        Dim IniKategorie As String, NeueInfoDatei As String
        Dim SchleifenZahlString As String, IniKategorieSchleife As String, GelesenerName As String
        Dim NeuerEintrag As String
        Dim WertStelle As Integer
        Dim IniGanz As String

        Abschnitt = Replace(Abschnitt, "[", "")
        Abschnitt = Replace(Abschnitt, "]", "")

        IniStream.Close()
        IniStream.Dispose()
        AbschnittLaenge = Abschnitt.Length
        ' Same prefix derivation as in HeaderLesen: the bracketed first line minus its last two
        ' characters.
        Abschnitt = Left(Abschnitt, AbschnittLaenge - 2)
        NeueInfoDatei = ""
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0


        ' Level 1 writes into section prefix & "00", the section that HeaderSchreiben creates. The
        ' new value is wrapped in double quotes.
        If IniEbene = 1 Then
            SchleifenZahlString = Format(0, "00")
            IniKategorie = Abschnitt & SchleifenZahlString
            If Sprache = "de-DE" Then
                IniKategorieText = "Name_GER"
                NeuerEintrag = Chr(34) & NeuerWert & Chr(34)
                WritePrivateProfileString(IniKategorie, IniKategorieText, NeuerEintrag, INF_DateiPfad)
            Else
                IniKategorieText = "Name_ENG"
                NeuerEintrag = Chr(34) & NeuerWert & Chr(34)
                WritePrivateProfileString(IniKategorie, IniKategorieText, NeuerEintrag, INF_DateiPfad)
            End If
        End If

        ' Format(i, "00") pads only below 10, so the sections go "01" to "99" and then "100" to
        ' "300". This range is wider than the 30 sections that EintragSchreibenNeu fills.
        If IniEbene = 2 Then
            For i As Integer = 1 To 300 Step 1
                SchleifenZahlString = Format(i, "00")
                IniKategorieSchleife = Abschnitt & SchleifenZahlString

                If Sprache = "de-DE" Then
                    IniKategorieText = "Name_GER"
                    WertStelle = GetPrivateProfileString(IniKategorieSchleife, IniKategorieText, Nothing, IniGanz, IniGanz.Length, INF_DateiPfad)
                Else
                    IniKategorieText = "Name_ENG"
                    WertStelle = GetPrivateProfileString(IniKategorieSchleife, IniKategorieText, Nothing, IniGanz, IniGanz.Length, INF_DateiPfad)
                End If
                GelesenerName = Left(IniGanz, WertStelle)

                ' The loop does not stop at the first match: every subcategory with the old name
                ' is renamed, and the last one wins the return value.
                If GelesenerName = AlterWert Then
                    If Sprache = "de-DE" Then
                        IniKategorieText = "Name_GER"
                        NeuerEintrag = Chr(34) & NeuerWert & Chr(34)
                        WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, NeuerEintrag, INF_DateiPfad)
                    Else
                        IniKategorieText = "Name_ENG"
                        NeuerEintrag = Chr(34) & NeuerWert & Chr(34)
                        WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, NeuerEintrag, INF_DateiPfad)
                    End If
                    NeueInfoDatei = IniKategorieSchleife
                End If
            Next
        End If
        Return NeueInfoDatei
    End Function
    ''' <summary>
    ''' Creates or overwrites the main category section: INF_Datei without ".inf" plus "_00", for
    ''' example "Kat.inf" gives "Kat_00". The same quoted name is stored for all four languages,
    ''' followed by Icon=3. Its name is the header whose prefix the other category methods derive.
    ''' </summary>
    Public Sub HeaderSchreiben(ByVal INF_Datei As String, ByVal INF_DateiPfad As String, ByVal HauptKategorie As String)
        Dim IniSchreibkategorie As String

        IniSchreibkategorie = Replace(INF_Datei, ".inf", "") & "_00"
        Dim IniKategorieText As String
        Dim KategorieWert As String
        IniKategorieText = "Name_ENG"
        KategorieWert = Chr(34) & HauptKategorie & Chr(34)
        WritePrivateProfileString(IniSchreibkategorie, IniKategorieText, KategorieWert, INF_DateiPfad)
        IniSchreibkategorie = Replace(INF_Datei, ".inf", "") & "_00"
        IniKategorieText = "Name_GER"
        KategorieWert = Chr(34) & HauptKategorie & Chr(34)
        WritePrivateProfileString(IniSchreibkategorie, IniKategorieText, KategorieWert, INF_DateiPfad)

        IniSchreibkategorie = Replace(INF_Datei, ".inf", "") & "_00"
        IniKategorieText = "Name_FRA"
        KategorieWert = Chr(34) & HauptKategorie & Chr(34)
        WritePrivateProfileString(IniSchreibkategorie, IniKategorieText, KategorieWert, INF_DateiPfad)

        IniSchreibkategorie = Replace(INF_Datei, ".inf", "") & "_00"
        IniKategorieText = "Name_POL"
        KategorieWert = Chr(34) & HauptKategorie & Chr(34)
        WritePrivateProfileString(IniSchreibkategorie, IniKategorieText, KategorieWert, INF_DateiPfad)
        IniSchreibkategorie = Replace(INF_Datei, ".inf", "") & "_00"

        ' Icon is written without quotes, unlike the names.
        IniKategorieText = "Icon"
        KategorieWert = "3"
        WritePrivateProfileString(IniSchreibkategorie, IniKategorieText, KategorieWert, INF_DateiPfad)

    End Sub

    ''' <summary>
    ''' Appends INF_Datei to the TreeOrder section of the file at INI_DateiPfad, under the key after
    ''' the highest non-empty FileNN key.
    ''' </summary>
    Public Sub INI_Schreiben(ByVal INI_Datei As String, ByVal INF_Datei As String, ByVal INI_DateiPfad As String)
        Dim Eintrag As String
        Dim IniGanz As String
        Dim WertStelle As Integer
        Dim Temps As Integer
        Dim FileNumTemp As String
        Dim NeueDatei As String
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0
        Temps = -1

        Dim ioffset As Integer
        ' Every key from File00 to File300 is probed, without stopping at gaps, so Temps ends at
        ' the highest filled index. Indices from 100 upward are formatted with three digits.
        For ioffset = 0 To 300
            FileNumTemp = Format(ioffset, "00")
            NeueDatei = "File" & FileNumTemp
            WertStelle = GetPrivateProfileString("TreeOrder", NeueDatei, Nothing, IniGanz, IniGanz.Length, INI_DateiPfad)
            Eintrag = Left(IniGanz, WertStelle)
            If Eintrag <> "" Then
                Temps = CInt(FileNumTemp)
            End If
        Next ioffset
        ' Example: filled File00 to File04 give Temps 4, so File05 is written. With no filled key,
        ' Temps stays -1 and File00 is written.
        NeueDatei = "File" & Format(Temps + 1, "00")
        WritePrivateProfileString("TreeOrder", NeueDatei, Chr(34) & INF_Datei & Chr(34), INI_DateiPfad)
    End Sub
    ''' <summary>
    ''' Adds a subcategory in the first slot from 01 to 30 whose Name_GER is empty. It returns that
    ''' section name, or "" when all 30 are taken. It writes no return type, so the string is
    ''' returned as an Object.
    ''' </summary>
    Public Function EintragSchreibenNeu(ByVal INF_DateiPfad As String, ByVal INF_Datei As String, ByVal UnterKategorie As String, ByVal ScanPath1 As String, ByVal ScanPath2 As String, ByVal ScanPath3 As String, ByVal ScanPath4 As String, ByVal ScanPath5 As String, ByVal ScanPath6 As String)
        Dim NeueDatei As String
        Dim IniStream As StreamReader = New StreamReader(INF_DateiPfad)
        Dim Abschnitt As String = IniStream.ReadLine
        Dim AbschnittLaenge As Integer
        Dim IniKategorieText As String
        Dim SchleifenZahlString As String, IniKategorieSchleife As String, GelesenerName As String
        Dim Eintrag As String

        Dim WertStelle As Integer
        Dim IniGanz As String


        Abschnitt = Replace(Abschnitt, "[", "")
        Abschnitt = Replace(Abschnitt, "]", "")

        IniStream.Close()
        IniStream.Dispose()
        AbschnittLaenge = Abschnitt.Length
        ' Prefix derivation matching HeaderLesen, so the new section continues the same numbering.
        Abschnitt = Left(Abschnitt, AbschnittLaenge - 2)
        NeueDatei = ""

        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0
        For i As Integer = 1 To 30 Step 1
            SchleifenZahlString = Format(i, "00")
            IniKategorieSchleife = Abschnitt & SchleifenZahlString
            IniKategorieText = "Name_GER"
            WertStelle = GetPrivateProfileString(IniKategorieSchleife, IniKategorieText, Nothing, IniGanz, IniGanz.Length, INF_DateiPfad)
            GelesenerName = Left(IniGanz, WertStelle)
            ' An empty Name_GER marks a free slot. A section that has only other keys is therefore
            ' treated as free and overwritten.
            If GelesenerName = "" Then


                IniKategorieText = "Name_ENG"
                Eintrag = Chr(34) & UnterKategorie & Chr(34)
                WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, Eintrag, INF_DateiPfad)
                IniKategorieText = "Name_GER"
                Eintrag = Chr(34) & UnterKategorie & Chr(34)
                WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, Eintrag, INF_DateiPfad)
                IniKategorieText = "Name_FRA"
                Eintrag = Chr(34) & UnterKategorie & Chr(34)
                WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, Eintrag, INF_DateiPfad)
                IniKategorieText = "Name_POL"
                Eintrag = Chr(34) & UnterKategorie & Chr(34)
                WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, Eintrag, INF_DateiPfad)
                ' FilterSection points at the section itself; ScanPath reads it back.
                IniKategorieText = "FilterSection"
                Eintrag = Chr(34) & IniKategorieSchleife & Chr(34)
                WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, Eintrag, INF_DateiPfad)

                NeueDatei = IniKategorieSchleife

                ' Only non-empty scan paths are written, quoted, as ScanPath1 to ScanPath6.
                ' ScanPath reads keys up to ScanPath20 and returns "" for the rest.
                If ScanPath1 <> "" Then
                    IniKategorieText = "ScanPath1"

                    ScanPath1 = Chr(34) & ScanPath1 & Chr(34)
                    WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, ScanPath1, INF_DateiPfad)
                End If
                If ScanPath2 <> "" Then
                    IniKategorieText = "ScanPath2"

                    ScanPath2 = Chr(34) & ScanPath2 & Chr(34)
                    WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, ScanPath2, INF_DateiPfad)
                End If
                If ScanPath3 <> "" Then
                    IniKategorieText = "ScanPath3"

                    ScanPath3 = Chr(34) & ScanPath3 & Chr(34)
                    WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, ScanPath3, INF_DateiPfad)
                End If
                If ScanPath4 <> "" Then
                    IniKategorieText = "ScanPath4"
                    ScanPath4 = Chr(34) & ScanPath4 & Chr(34)
                    WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, ScanPath4, INF_DateiPfad)
                End If
                If ScanPath5 <> "" Then
                    IniKategorieText = "ScanPath5"
                    ScanPath5 = Chr(34) & ScanPath5 & Chr(34)
                    WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, ScanPath5, INF_DateiPfad)
                End If
                If ScanPath6 <> "" Then
                    IniKategorieText = "ScanPath6"
                    ScanPath6 = Chr(34) & ScanPath6 & Chr(34)
                    WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, ScanPath6, INF_DateiPfad)
                End If
                ' Types is stored unquoted with the fixed value 24.
                IniKategorieText = "Types"
                Eintrag = "24"
                WritePrivateProfileString(IniKategorieSchleife, IniKategorieText, Eintrag, INF_DateiPfad)
                ' Stops after the first free slot, so each call adds at most one subcategory.
                Exit For
            End If

        Next
        Return NeueDatei
    End Function

    ''' <summary>
    ''' Returns the character code of the first character as decimal text, for example "A" gives
    ''' "65". An empty string makes Asc throw.
    ''' </summary>
    Public Function GetAsci(ByVal Test As String) As String
        Dim Rückgabe As Integer
        Rückgabe = Asc(Test)
        Return CStr(Rückgabe)
    End Function


    ''' <summary>
    ''' Returns a flat list. For each section whose header starts with "[Cate", it adds the
    ''' section's number and then that section's File0001, File0002 and later values, up to the
    ''' first empty or missing key. A missing file gives an empty list.
    ''' </summary>
    Public Function INI_Neue_Modelle_Lesen(ByVal Suchpfad As String) As List(Of String)
        Dim Rueckgabe = New List(Of String)
        If File.Exists(Suchpfad) Then
            Dim MaxEintraege As Integer
            MaxEintraege = 3000
            Dim wertstelle As Integer
            Dim Datei As String
            Datei = ""
            'Datei öffnen und lesen

            Dim IniStream As StreamReader = New StreamReader(Suchpfad)

            Dim Zeile As String
            Dim ListKategorie As List(Of String) = New List(Of String)
            While IniStream.Peek >= 0
                Zeile = IniStream.ReadLine
                ' The prefix check is case-sensitive. Brackets are removed so the name can be
                ' passed as a section to the profile read.
                If Zeile.StartsWith("[Cate") Then
                    Zeile = Zeile.Replace("[", "")
                    Zeile = Zeile.Replace("]", "")
                    ListKategorie.Add(Zeile)
                End If
            End While
            IniStream.Close()
            IniStream.Dispose()

            For Each Intm_Kategorie In ListKategorie
                Dim NewKat As String
                Dim Num_One As String
                Dim Num_Two As String
                NewKat = Nothing
                Num_One = Nothing
                Num_Two = Nothing

                ' The number is taken from the last one or two characters. "Category12" gives "12"
                ' and "Category7" gives "7"; if only the second-to-last character is a digit, that
                ' digit alone is used.
                If IsNumeric(Mid(Intm_Kategorie, Intm_Kategorie.Length, 1)) Then
                    Num_One = Mid(Intm_Kategorie, Intm_Kategorie.Length, 1)
                End If
                If IsNumeric(Mid(Intm_Kategorie, Intm_Kategorie.Length - 1, 1)) Then
                    Num_Two = Mid(Intm_Kategorie, Intm_Kategorie.Length - 1, 1)
                Else
                    Num_Two = Nothing
                End If
                ' Comparing a string to Nothing is true for Nothing or "", so a missing second
                ' digit leaves the single digit.
                If Num_Two = Nothing Then
                    NewKat = Num_One
                Else
                    NewKat = Num_Two & Num_One
                End If
                ' This number entry comes directly before the file entries of its category, so
                ' order in the list carries the grouping.
                Rueckgabe.Add(NewKat)


                Dim IniGanz As String
                'Rückgabewert aus Initbereich zurücksetzen
                IniGanz = New String(Chr(32), 1024)
                'Stelle im Initbereich auf 0 setzen
                wertstelle = 0

                Datei = ""
                ' Keys use four digits, File0001 to File3000, and reading stops at the first gap,
                ' so later files after a gap are not returned.
                For ioffset3 As Integer = 1 To MaxEintraege Step 1
                    'Hier bekommt Datei die laufende Nummer
                    Datei = Format(ioffset3, "0000")
                    Dim DateiSchleife As String

                    DateiSchleife = "File" & Datei

                    Dim Leer As String
                    Leer = Nothing
                    wertstelle = GetPrivateProfileString(Intm_Kategorie, DateiSchleife, Leer, IniGanz, IniGanz.Length, Suchpfad)
                    If wertstelle > 0 Then
                        Rueckgabe.Add(Left(IniGanz, wertstelle))
                    Else
                        Exit For
                    End If

                Next

            Next

        End If
        Return Rueckgabe
    End Function

    ''' <summary>
    ''' Returns exactly ten FileInfo values in a fixed order: Name_GER, Description_GER, PdfDoc_GER,
    ''' Country, Creator_Model, Creator_Original, Generation, Deployment_Start, Deployment_End and
    ''' Icon. A missing key leaves "" at its index.
    ''' </summary>
    Public Function INI_Modell_Lesen(ByVal Pfad As String) As List(Of String)
        Dim Listus As List(Of String) = New List(Of String)
        Dim IniGanz As String
        Dim WertStelle As Integer
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0
        ' The path is upper-cased first, so the extension swap works for any case;
        ' "C:\Models\car.3dm" becomes "C:\MODELS\CAR.INI".
        Pfad = Replace(UCase(Pfad), ".3DM", ".INI")

        If File.Exists(Pfad) Then
            WertStelle = GetPrivateProfileString("FileInfo", "Name_GER", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Description_GER", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "PdfDoc_GER", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Country", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Creator_Model", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Creator_Original", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Generation", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Deployment_Start", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Deployment_End", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Icon", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))


        Else
            ' Fallback: without an .INI next to the model, the same file is looked for under a
            ' "\RESOURCEN.UNP\" folder instead of "\RESOURCEN\". That path is not checked for
            ' existence, so a miss still yields ten empty entries.
            Pfad = UCase(Pfad)
            Pfad = Replace(Pfad, "\RESOURCEN\", "\RESOURCEN.UNP\")


            WertStelle = GetPrivateProfileString("FileInfo", "Name_GER", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Description_GER", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "PdfDoc_GER", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Country", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Creator_Model", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Creator_Original", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Generation", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Deployment_Start", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Deployment_End", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))
            WertStelle = GetPrivateProfileString("FileInfo", "Icon", Nothing, IniGanz, IniGanz.Length, Pfad)
            Listus.Add(Left(IniGanz, WertStelle))

        End If

        Return Listus
    End Function
    ''' <summary>
    ''' Reads the Name value of consecutive sections with a three-digit suffix. For example, a first
    ''' line "[Abc001]" gives the prefix "Abc", then Abc001, Abc002 and so on are read until the
    ''' first missing or empty name.
    ''' </summary>
    Public Function KonLesen(ByVal Suchpfad As String) As List(Of String)
        Dim Listus As List(Of String) = New List(Of String)
        Dim IniGanz As String
        Dim WertStelle As Integer
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0
        Dim IniStream As StreamReader = New StreamReader(Suchpfad)
        Dim Abschnitt As String = IniStream.ReadLine
        IniStream.Close()
        IniStream.Dispose()
        Abschnitt = Replace(Abschnitt, "[", "")
        Abschnitt = Replace(Abschnitt, "]", "")
        ' Three characters are cut here, unlike the two in the category methods, because this file
        ' numbers its sections with three digits.
        Abschnitt = Left(Abschnitt, Abschnitt.Length - 3)
        Dim SchleifenZahlString As String, IniKategorieSchleife As String

        ' Format "000" gives 001 to 999 and then four digits from 1000 on.
        For i As Integer = 1 To 3000 Step 1
            SchleifenZahlString = Format(i, "000")
            IniKategorieSchleife = Abschnitt & SchleifenZahlString
            WertStelle = GetPrivateProfileString(IniKategorieSchleife, "Name", Nothing, IniGanz, IniGanz.Length, Suchpfad)

            If WertStelle > 0 Then
                Listus.Add(Left(IniGanz, WertStelle))
            Else
                Exit For
            End If

        Next
        Return Listus
    End Function

    ''' <summary>
    ''' Returns 23 entries for the section Ueberschrift: Name_GER, FilterSection, Types, then
    ''' ScanPath1 to ScanPath20. Missing keys give "" in place, so the index always identifies the
    ''' key.
    ''' </summary>
    Public Function ScanPath(ByVal SuchDatei As String, ByVal Ueberschrift As String) As List(Of String)
        Dim AnzahlScanPfade As Integer
        Dim Listus As List(Of String) = New List(Of String)
        AnzahlScanPfade = 20
        Dim WertStelle As Integer
        Dim IniGanz As String
        Dim IniKategorie As String
        Dim lpKeyName As String

        Dim IniKategorieText As String
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0
        IniKategorie = ""
        lpKeyName = ""

        IniKategorie = Ueberschrift
        IniKategorieText = "Name_GER"
        WertStelle = GetPrivateProfileString(IniKategorie, IniKategorieText, Nothing, IniGanz, IniGanz.Length, SuchDatei)
        Listus.Add(Left(IniGanz, WertStelle))

        IniKategorieText = "FilterSection"
        WertStelle = GetPrivateProfileString(IniKategorie, IniKategorieText, Nothing, IniGanz, IniGanz.Length, SuchDatei)
        Listus.Add(Left(IniGanz, WertStelle))
        IniKategorieText = "Types"
        WertStelle = GetPrivateProfileString(IniKategorie, IniKategorieText, Nothing, IniGanz, IniGanz.Length, SuchDatei)
        Listus.Add(Left(IniGanz, WertStelle))

        ' Key names are not padded ("ScanPath1", not "ScanPath01"), which matches how
        ' EintragSchreibenNeu writes them.
        For i As Integer = 1 To AnzahlScanPfade Step 1
            lpKeyName = "ScanPath" & i

            IniKategorieText = Nothing


            WertStelle = GetPrivateProfileString(IniKategorie, lpKeyName, Nothing, IniGanz, IniGanz.Length, SuchDatei)
            Listus.Add(Left(IniGanz, WertStelle))

        Next
        Return Listus
    End Function

    ''' <summary>
    ''' Lists the German names of movable axes from keys MovAxis1_GER to MovAxis100_GER in the
    ''' model's .INI file. Each entry is "number-#-name", for example MovAxis3_GER=Lift gives
    ''' "3-#-Lift".
    ''' </summary>
    Public Function INI_Modell_Achse_Lesen(ByVal Suchpfad As String) As List(Of String)
        Suchpfad = UCase(Suchpfad)
        Suchpfad = Replace(Suchpfad, ".3DM", ".INI")
        Dim Listus As List(Of String) = New List(Of String)
        Dim lpKeyName As String
        Dim ZeichenKette As String
        Dim Trenner As String
        Dim SprachZusatz As String
        Trenner = "-#-"
        lpKeyName = ""
        ZeichenKette = "MovAxis"
        SprachZusatz = "_GER"
        Dim IniGanz As String
        Dim WertStelle As Integer
        IniGanz = New String(Chr(32), 1024)
        WertStelle = 0

        ' Missing numbers are skipped rather than ending the loop, so the number is kept inside
        ' each entry instead of relying on list position.
        For i = 1 To 100
            lpKeyName = ZeichenKette & i & SprachZusatz
            WertStelle = GetPrivateProfileString("FileInfo", lpKeyName, Nothing, IniGanz, IniGanz.Length, Suchpfad)
            If WertStelle > 0 Then
                Dim Achsname As String
                Achsname = Left(IniGanz, WertStelle)
                Listus.Add(i & Trenner & Achsname)

            End If
        Next

        Return Listus
    End Function
    ''' <summary>
    ''' Writes Wert unchanged and unquoted into FileInfo. Datei and Achse are used as given, so to
    ''' be read back by INI_Modell_Achse_Lesen they must be the .INI path and a key of the form
    ''' MovAxisN_GER.
    ''' </summary>
    Public Sub INI_Modell_Achse_Schreiben(ByVal Datei As String, ByVal Achse As String, ByVal Wert As String)

        WritePrivateProfileString("FileInfo", Achse, Wert, Datei)
    End Sub

End Class
