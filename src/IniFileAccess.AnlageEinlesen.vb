' Reads names out of an XML layout file and reads single values out of INI files. Anlage_Einlesen
' loads the XML and uses the Segment string to pick one branch: track and signal names from the
' ID-th Gleissystem, building names from the ID-th Gebaeudesammlung, goods names, or rolling-stock
' types across all Zugverband elements. It returns the distinct names in the order they are found.
' INI_Eintrag_Lesen is separate and fetches one key through the Win32 GetPrivateProfileString
' call.
Partial Public Class IniFileAccess

    ''' <summary>
    ''' Instance-level list shared across calls; the Immobilie branch empties it after each read.
    ''' </summary>
    Dim Gebaeude As New List(Of String)

    Function Anlage_Einlesen(ByVal AnlagenName As String, ByVal Segment As String, ByVal ID As Integer) As List(Of String)

        'Segment = Anlagensegment bzw Fahrzeugordner
        Dim Maxi As Integer
        Dim Maxi2 As Integer
        Dim Maxi3 As Integer
        Dim Maxi4 As Integer
        Dim Maxi5 As Integer
        Dim Maxi6 As Integer

        Dim Doc As XElement
        ' The file is loaded outside any Try, so a missing or malformed file raises to the caller.
        Doc = XElement.Load(AnlagenName)

        ' Every branch checks Contains before adding, so each name appears only once, in
        ' first-seen order.
        Dim Rückgabe As New List(Of String)

        Dim tmp As String = ""

        If Segment = "Gleis" Then
            Maxi = 0
            Try
                ' An ID past the last Gleissystem makes the indexer throw, and the Catch turns
                ' that into an empty result.
                Maxi = Doc.Elements("Gleissystem")(ID).Elements("Gleis").Count
            Catch
                Maxi = 0
            End Try


            If Maxi > 0 Then
                For ix = 0 To Maxi - 1

                    Maxi4 = Doc.Elements("Gleissystem")(ID).Elements("Gleis")(ix).Elements("Meldung").Count
                    tmp = Doc.Elements("Gleissystem")(ID).Elements("Gleis")(ix).@gsbname
                    ' In VB, = Nothing is also true for an empty string, so such a track is
                    ' skipped along with its Meldung names.
                    If tmp = Nothing Then Continue For
                    If Not Rückgabe.Contains(tmp) Then
                        Rückgabe.Add(tmp)
                    End If
                    If Maxi4 > 0 Then
                        For jj = 0 To Maxi4 - 1

                            tmp = Doc.Elements("Gleissystem")(ID).Elements("Gleis")(ix).Elements("Meldung")(jj).@name
                            ' A track named A with Meldungen A and M1 yields A, M1; the second A
                            ' is dropped.
                            If tmp = Nothing Then Continue For

                            If Not Rückgabe.Contains(tmp) Then
                                Rückgabe.Add(tmp)
                            End If
                        Next
                    End If
                Next

            End If

        End If

        If Segment = "Immobilie" Then
            ' Any failure ends the loop but keeps the names already collected.
            Try
                Maxi2 = Doc.Elements("Gebaeudesammlung")(ID).Elements("Immobile").Count
                If Maxi2 > 0 Then
                    For ix = 0 To Maxi2 - 1
                        tmp = Doc.Elements("Gebaeudesammlung")(ID).Elements("Immobile")(ix).@gsbname
                        If Not Rückgabe.Contains(tmp) Then
                            Rückgabe.Add(tmp)
                        End If
                    Next
                End If

            Catch

            End Try

            ' This runs whether or not the read succeeded.
            Gebaeude.Clear()

        End If

        If Segment = "Güter" Then

            Try
                ' The ID argument plays no part here.
                Maxi3 = Doc.Elements("Goods").Elements("Good").Count
                If Maxi3 > 0 Then
                    For ix = 0 To Maxi3 - 1
                        tmp = Doc.Elements("Goods").Elements("Good")(ix).@gsbname
                        If Not Rückgabe.Contains(tmp) Then
                            Rückgabe.Add(tmp)
                        End If

                    Next
                End If

            Catch

            End Try

        End If


        If Segment = "Rollmaterial" Then
            Try
                Maxi5 = Doc.Elements("Fuhrpark").Elements("Zugverband").Count
                If Maxi5 > 0 Then
                    For ixx = 0 To Maxi5 - 1
                        Maxi6 = Doc.Elements("Fuhrpark").Elements("Zugverband")(ixx).Elements("Rollmaterial").Count
                        If Maxi6 > 0 Then
                            For ix = 0 To Maxi6 - 1
                                tmp = Doc.Elements("Fuhrpark").Elements("Zugverband")(ixx).Elements("Rollmaterial")(ix).@typ
                                ' The duplicate check uses the prefixed form, so typ X appears
                                ' once as \Rollmaterial\X across all Zugverband elements.
                                If Not Rückgabe.Contains("\Rollmaterial\" & tmp) Then
                                    Rückgabe.Add("\Rollmaterial\" & tmp)
                                End If
                            Next
                        End If
                    Next
                End If

            Catch

            End Try

        End If


        ' An unknown Segment matches no branch and yields an empty list.
        Return Rückgabe

    End Function

    Public Function INI_Eintrag_Lesen(Dateiname As String, Schluessel1 As String, Schluessel2 As String) As Object

        Dim Wert As String = ""
        Const UserBuffer As Int32 = 1024
        Dim Puffer As String = New String(Chr(32), UserBuffer)
        Dim Laenge As Int32
        Laenge = 0
        ' With Nothing as the default, a missing section or key returns length zero, which gives
        ' an empty string.
        Laenge = GetPrivateProfileString(Schluessel1, Schluessel2, Nothing, Puffer, Puffer.Length, Dateiname)
        ' GetPrivateProfileString returns the number of characters it copied, without the null, so
        ' Left keeps just those. A value of abc gives 3 and returns abc, and values longer than
        ' the buffer come back cut short.
        Wert = Left(Puffer, Laenge)
        Return Wert
    End Function

End Class
