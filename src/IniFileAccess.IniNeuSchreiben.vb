' Deletes one named entry from the records of an INI file and closes the gap it leaves in their
' numbering. The matching record is removed from the shared collection. Each later record of the
' same file gets its ID lowered by one and its section names rebuilt. The file is then deleted and
' written again from the collection in ID order. The old and new section names gathered during
' renumbering drive updates of two tables in the SQLite database Models.db.
Imports System
Imports System.IO
Imports System.Data.SQLite

Partial Public Class IniFileAccess

    Public Sub INI_Neu_Schreiben(ByVal INIDatei As String, ByVal Was As String, ByVal EEP_Kategorie_Pfad As String, ByVal NameDelete As String, ByVal Datensaetze As Object)
        ' Only the "L" mode does anything; any other value of Was leaves the file, the collection
        ' and the database unchanged.
        If Was = "L" Then
            'Einzelne Datensätze nach dem gelöschten EEP-Objekt neu schreiben
            Dim Nummer_Loeschen As Integer = 0
            Dim i As Integer = 0
            ' Finds the first record of this file whose German name matches; Exit For skips the
            ' increment, so i stops at that record's position and RemoveAt drops exactly it.
            For Each DS As Object In Datensaetze
                If DS.A_INF_Path = INIDatei Then
                    If DS.D_Name_GER = NameDelete Then
                        Nummer_Loeschen = DS.D_ID
                        Exit For
                    End If
                Else
                End If
                i += 1
            Next
            Datensaetze.RemoveAt(i)
            '---------------------------------------------------

            'Daten sortieren
            i = 0
            Dim DS_Comp As Datensatz = Nothing
            Dim Nummer As Integer = 0
            Dim DS1 As Datensatz = Nothing
            Dim D_File_ID_Alt As String
            Dim D_File_ID_Neu As String
            Dim Nummer_Veraendern_Alt As New List(Of String)
            Dim Nummer_Veraendern_Neu As New List(Of String)

            Dim Nummern_Veraendern As New List(Of Integer)
            ' Positions are gathered after RemoveAt, so they index the shortened collection; only
            ' records of the same file with a higher ID are picked.
            For Each DS As Object In Datensaetze
                If DS.A_INF_Path = INIDatei Then
                    If DS.D_ID > Nummer_Loeschen Then
                        Nummern_Veraendern.Add(i)
                    End If
                Else
                End If
                i += 1
            Next

            For Each Nummer_Aendern As Integer In Nummern_Veraendern
                DS_Comp = Datensaetze(Nummer_Aendern)
                D_File_ID_Alt = Format(DS_Comp.D_ID, "00")
                ' Format pads to two digits: a record with D_ID 5 and D_Name "Signal" becomes ID 4
                ' with section "Signal04", and ID 10 becomes "09".
                D_File_ID_Neu = Format(DS_Comp.D_ID - 1, "00")
                ' Old and new section names are appended in pairs at the same index, which the
                ' database loop pairs up by k.
                Nummer_Veraendern_Alt.Add(DS_Comp.D_FilterSection)
                DS_Comp.D_ID = DS_Comp.D_ID - 1
                DS_Comp.D_Kompletter_Name = DS_Comp.D_Name & D_File_ID_Neu
                DS_Comp.D_FilterSection = DS_Comp.D_Name & D_File_ID_Neu
                Nummer_Veraendern_Neu.Add(DS_Comp.D_FilterSection)
                Datensaetze(Nummer_Aendern) = DS_Comp
            Next
            '---------------------------------------------------

            'INI überschreiben
            File.Delete(INIDatei)

            ' The file is rebuilt from nothing, so every remaining record of this file has to be
            ' written back; i2 is their count.
            Dim i2 As Integer = 0
            For Each DS As Object In Datensaetze
                If DS.A_INF_Path = INIDatei Then
                    i2 += 1
                Else
                End If
            Next

            ' Sections are written in ID order 1 to i2, which relies on the renumbered IDs being
            ' contiguous from 1; a record whose ID is outside that range is not written.
            For i3 As Integer = 1 To i2
                For Each DS As Object In Datensaetze
                    If DS.A_INF_Path = INIDatei And DS.D_ID = i3 Then
                        ' For each record its header section goes first, with empty English,
                        ' French and Polish names.
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.H_Kompletter_Name, "Name_ENG", "", False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.H_Kompletter_Name, "Name_GER", DS.H_Name_GER, False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.H_Kompletter_Name, "Name_FRA", "", False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.H_Kompletter_Name, "Name_POL", "", False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.H_Kompletter_Name, "Icon", DS.H_IconID, True)

                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "Name_ENG", "", False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "Name_GER", DS.D_Name_GER, False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "Name_FRA", "", False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "Name_POL", "", False)
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "FilterSection", DS.D_FilterSection, False)

                        Dim Laufvariable As Integer = 1
                        ' Scan paths become numbered keys starting at 1, so two paths give
                        ' ScanPath1 and ScanPath2.
                        For Each Pfad As Object In DS.D_ScanPath
                            INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "ScanPath" & Laufvariable, Pfad, False)
                            Laufvariable += 1
                        Next

                        Dim Type As String = ""
                        ' The flag records whether the first item has been taken, so types join as
                        ' "A,B,C" with no leading comma.
                        Dim Laufvariable2 As Integer = 0
                        For Each DS_Ty As Object In DS.D_Types
                            If Laufvariable2 > 0 Then
                                Type = Type & "," & DS_Ty
                            Else
                                Type = DS_Ty
                                Laufvariable2 = 1
                            End If
                        Next
                        ' Types is written even when the joined list is empty, whereas Icons below
                        ' is skipped in that case.
                        INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "Types", Type, True)

                        Dim Icons As String = ""
                        Laufvariable2 = 0
                        For Each IC_Ty As Object In DS.D_Icons
                            If Laufvariable2 > 0 Then
                                Icons = Icons & "," & IC_Ty
                            Else
                                Icons = IC_Ty
                                Laufvariable2 = 1
                            End If
                        Next
                        If Icons <> "" Then
                            INF_Schreiben_Einzeln_Wert(DS.A_INF_Path, DS.D_Kompletter_Name, "Icons", Icons, True)
                        Else
                        End If
                    End If
                Next
            Next
            '---------------------------------------------------

            'Datenbanken korrigieren
            Dim DB_Con_Kat As New SQLiteConnection
            Dim DB_Com_Kat As New SQLiteCommand
            DB_Con_Kat.ConnectionString = "Data Source=" & EEP_Kategorie_Pfad & "\Models.db" & ";useutf16encoding = True"
            DB_Con_Kat.Open()
            ' Each renumbered entry in list order. A list read from the file is in ascending order,
            ' so no row moves twice. LIKE treats % and _ in the old section as wildcards.
            For k As Integer = 0 To Nummer_Veraendern_Alt.Count - 1
                ' A fresh command for each statement keeps AddWithValue from adding duplicate
                ' parameter names to a command that already holds them.
                DB_Com_Kat = DB_Con_Kat.CreateCommand

                ' With no wildcards present, LIKE matches an sPath equal to the old section name,
                ' and SQLite compares ASCII letters case-insensitively here.
                DB_Com_Kat.CommandText = "UPDATE DB_KAT SET sSection = @Neu WHERE sPath LIKE @Alt;"
                DB_Com_Kat.Parameters.AddWithValue("@Neu", Nummer_Veraendern_Neu(k))
                DB_Com_Kat.Parameters.AddWithValue("@Alt", Nummer_Veraendern_Alt(k))
                DB_Com_Kat.ExecuteNonQuery()

                DB_Com_Kat = DB_Con_Kat.CreateCommand
                ' The same rename is applied to the Models table, so both tables follow the
                ' renumbered sections.
                DB_Com_Kat.CommandText = "UPDATE Models SET sSection = @Neu WHERE sPath LIKE @Alt;"
                DB_Com_Kat.Parameters.AddWithValue("@Neu", Nummer_Veraendern_Neu(k))
                DB_Com_Kat.Parameters.AddWithValue("@Alt", Nummer_Veraendern_Alt(k))
                DB_Com_Kat.ExecuteNonQuery()
            Next
            DB_Con_Kat.Close()
            '--------------------------------------------------

        Else
        End If
    End Sub
End Class
