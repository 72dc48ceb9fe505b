' Reads properties of a model file through a late-bound object and flattens them into one list of
' strings. Achsen_Lesen loads the file into Woher, pauses, and then, for each keyword found in
' Was, calls the matching queries on Woher and appends the returned values in a fixed order.
' Several keywords may be combined in Was. Their blocks always appear in the order the code checks
' them, not in the order they appear in Was. Callers must know each block's count and order to
' read the flat list back.
Imports System.Threading

Partial Public Class IniFileAccess
    ''' <summary>
    ''' Woher is Object, so every member call is late-bound and resolved at run time, and a member
    ''' it lacks raises an exception there. Integer, Boolean and Single values are converted to text
    ''' as they are added, so Booleans become True or False.
    ''' </summary>
    Public Function Achsen_Lesen(ByVal Woher As Object, ByVal Dateiname As String, ByVal Was As String, ByVal Pruefen As Boolean) As List(Of String)

        ' Assigning the function name first means a path that ends without Return still hands back
        ' this empty list rather than Nothing.
        Achsen_Lesen = New List(Of String)
        Dim _Value As String

        Woher.filename = Dateiname
        Woher.EnableAutoRotate(0)
        ' Blocks the calling thread for one second before any query, so every call takes at least
        ' that long.
        Thread.Sleep(1000)
        _Value = UCase(Dateiname)
        ' The test runs on the upper-cased path, so case is ignored. Files under this folder get
        ' no queries at all.
        If _Value.Contains("\GLEISOBJEKTE\SYSTEM") Then
        Else


            If Was.Contains("Lod") Then
                Dim res As Boolean
                Dim _Lodsection0 As Integer
                Dim _Lodsection10 As Integer
                Dim _Lodsection30 As Integer
                Dim _Lodsection50 As Integer
                Dim _Lodsection100 As Integer
                Dim _Lodsection200 As Integer

                Dim __Lodsection10 As Integer
                Dim __Lodsection30 As Integer
                Dim __Lodsection50 As Integer
                Dim __Lodsection100 As Integer
                Dim jederanderer As Integer

                ' GetLODInfo takes the 200 level first, before levels 0 to 100. The
                ' double-underscore copies are the ones trimmed and returned, while the
                ' single-underscore originals stay unchanged for the subtraction below.
                res = Woher.GetLODInfo(_Lodsection200, _Lodsection0, _Lodsection10, _Lodsection30, _Lodsection50, _Lodsection100)
                __Lodsection10 = _Lodsection10
                __Lodsection30 = _Lodsection30
                __Lodsection50 = _Lodsection50
                __Lodsection100 = _Lodsection100
                jederanderer = 0


                Dim _AnzahlLod As Integer = 0
                ' When level 10 is unset, level 0 takes its place. For example, 0=1000 and 10=0
                ' put 1000 in the first level slot, and level 30 is compared against it.
                If _Lodsection10 = 0 Then __Lodsection10 = _Lodsection0

                ' Each level is kept only if it is set and differs from the level before it. Once a
                ' level collapses, the later ones are zeroed, and _AnzahlLod counts the distinct
                ' steps.
                ' Example: 10=400, 30=300, 50=200, 100=100 gives _AnzahlLod=3.
                If __Lodsection10 <> __Lodsection30 And __Lodsection30 <> 0 Then
                    _AnzahlLod = _AnzahlLod + 1
                Else
                    __Lodsection30 = 0
                    __Lodsection50 = 0
                    __Lodsection100 = 0
                End If

                If __Lodsection30 <> __Lodsection50 And __Lodsection50 <> 0 Then
                    _AnzahlLod = _AnzahlLod + 1
                Else
                    __Lodsection50 = 0
                    __Lodsection100 = 0
                End If
                If __Lodsection50 <> __Lodsection100 And __Lodsection100 <> 0 Then
                    _AnzahlLod = _AnzahlLod + 1
                    ' This is computed only when level 100 is set and differs from level 50. With
                    ' level 0 = 1000 and the example values, it gives 1000-400-300-200-100 = 0.
                    jederanderer = _Lodsection0 - __Lodsection10 - __Lodsection30 - __Lodsection50 - __Lodsection100
                Else
                    __Lodsection100 = 0
                End If


                ' This block always adds six entries: the step count, the four trimmed levels (0
                ' where cut off), and the remainder, which stays 0 unless level 100 survived.
                Achsen_Lesen.Add(_AnzahlLod)
                Achsen_Lesen.Add(__Lodsection10)
                Achsen_Lesen.Add(__Lodsection30)
                Achsen_Lesen.Add(__Lodsection50)
                Achsen_Lesen.Add(__Lodsection100)
                Achsen_Lesen.Add(jederanderer)
            End If

            If Was.Contains("UserTextur") Then
                Dim _dynlight As Boolean
                Dim _usercolors1 As Boolean
                Dim _usercolors2 As Boolean

                Dim res As Boolean
                ' Three flags, appended in the order they are passed to the call.
                res = Woher.GetUserTextureInfo(_dynlight, _usercolors1, _usercolors2)
                Achsen_Lesen.Add(_dynlight)
                Achsen_Lesen.Add(_usercolors1)
                Achsen_Lesen.Add(_usercolors2)
            End If
            If Was.Contains("Kabine") Then
                Dim _Value_bol As Boolean
                _Value_bol = Woher.IsCabin()
                Achsen_Lesen.Add(_Value_bol)
            End If

            If Was.Contains("Rauch") Then
                Dim _value_bol As Boolean
                _value_bol = Woher.IsSmoke()
                Achsen_Lesen.Add(_value_bol)
            End If
            If Was.Contains("Staub") Then
                Dim _value_bol As Boolean
                _value_bol = Woher.IsDust()
                Achsen_Lesen.Add(_value_bol)
            End If
            If Was.Contains("Feuer") Then
                Dim _value_bol As Boolean
                _value_bol = Woher.IsFire()
                Achsen_Lesen.Add(_value_bol)
            End If
            If Was.Contains("Sound") Then
                Dim _start1, _start2, _end1, _end2 As Boolean
                Dim res As Boolean
                ' The call fills start1, end1, start2 and end2 in that order, and they are
                ' appended in that same order.
                res = Woher.IsSound(_start1, _end1, _start2, _end2)
                Achsen_Lesen.Add(_start1)
                Achsen_Lesen.Add(_end1)
                Achsen_Lesen.Add(_start2)
                Achsen_Lesen.Add(_end2)
            End If
            If Was.Contains("Unbekannt") Then
                Dim _value_bol1, _value_bol2 As Boolean
                Dim res As Boolean
                res = Woher.IsWind(_value_bol1, _value_bol2)
                Achsen_Lesen.Add(_value_bol1)
                Achsen_Lesen.Add(_value_bol2)
            End If
            If Was.Contains("Güter") Then
                Dim _value_bol1, _value_bol2 As Boolean
                Dim res As Boolean
                res = Woher.IsVehicleLoad(_value_bol1, _value_bol2)
                Achsen_Lesen.Add(_value_bol1)
                Achsen_Lesen.Add(_value_bol2)
            End If
            If Was.Contains("GleisID") Then
                Dim _value_int As Integer
                Dim res As Boolean
                res = Woher.GetTrackId(_value_int)
                If _value_int = 0 Then                    'Achsen MAnager geht net immer bei gleisobjekten
                    ' Dividing gives a Double, and storing it in an Integer rounds a tie to the
                    ' even value. A result of 5 gives 2.5 and then 2, while 7 gives 3.5 and then
                    ' 4.
                    _value_int = Woher.GetModelInfo / 2
                    Achsen_Lesen.Add(_value_int)
                Else
                    Achsen_Lesen.Add(_value_int)
                End If
            End If
            If Was.Contains("Rollmaterial") Then
                Dim res As Boolean
                Dim _pullforce As Single
                Dim _tractiveeffort As Single
                Dim _power As Single
                Dim _wheeldiameter As Single
                Dim _fuel_theo_amount As Single
                Dim _fuelcost As Single
                Dim _fuel_sign As Single
                Dim _fuel_amount As Single
                Dim _fuel_sign2 As Single
                Dim _fuel_amount2 As Single
                Dim _fuel_type As Single
                Dim _rev As Integer
                Dim _maxspeed As Single

                Dim _capacity As Single
                Dim _flat_pullforce As Single
                Dim _flat_speed As Single
                Dim _numofrequiredpowerpack As Integer


                Dim _startupspeed As Single
                Dim _gear1 As Single
                Dim _gear2 As Single
                Dim _gear3 As Single
                Dim _gear4 As Single
                Dim _gear5 As Single

                ' Three calls and GetMaxSpeed fill the values below. The list then gets 23 entries
                ' in a fixed order that mixes them, with capacity first and the second fuel sign
                ' last, so readers must index by that order.
                res = Woher.GetVehicleInfo(_capacity, _startupspeed, _pullforce, _tractiveeffort, _fuel_type)
                res = Woher.GetVehicleEngineInfo(_power, _wheeldiameter, _fuel_theo_amount, _fuelcost, _rev)
                _maxspeed = Woher.GetMaxSpeed

                res = Woher.GetVehicleTransmissionInfo(_numofrequiredpowerpack, _flat_pullforce, _flat_speed, _gear1, _gear2, _gear3, _gear4, _gear5, _fuel_amount, _fuel_sign, _fuel_amount2, _fuel_sign2)

                Achsen_Lesen.Add(_capacity)
                Achsen_Lesen.Add(_startupspeed)
                Achsen_Lesen.Add(_pullforce)
                Achsen_Lesen.Add(_tractiveeffort)
                Achsen_Lesen.Add(_fuel_type)
                Achsen_Lesen.Add(_power)
                Achsen_Lesen.Add(_wheeldiameter)
                Achsen_Lesen.Add(_fuel_theo_amount)
                Achsen_Lesen.Add(_fuelcost)
                Achsen_Lesen.Add(_rev)
                Achsen_Lesen.Add(_maxspeed)
                Achsen_Lesen.Add(_numofrequiredpowerpack)
                Achsen_Lesen.Add(_flat_pullforce)
                Achsen_Lesen.Add(_flat_speed)
                Achsen_Lesen.Add(_gear1)
                Achsen_Lesen.Add(_gear2)
                Achsen_Lesen.Add(_gear3)
                Achsen_Lesen.Add(_gear4)
                Achsen_Lesen.Add(_gear5)
                Achsen_Lesen.Add(_fuel_amount)
                Achsen_Lesen.Add(_fuel_sign)
                Achsen_Lesen.Add(_fuel_amount2)
                Achsen_Lesen.Add(_fuel_sign2)

            End If
            If Was.Contains("Achsen") Then
                Dim _Achsen_Counter As Integer
                Dim Res As Boolean
                Dim _temp_Value As String
                Dim _temp_Int As Integer
                Dim i As Integer

                Dim _axis1, _axis2 As Single
                'Achsen
                _Achsen_Counter = 0

                ' Indices 0 to 50 cap this pass at 51 axes. The loop stops at the first index
                ' whose returned name begins with a null character.
                For i = 0 To 50
                    ' A fresh 116-character buffer of # is passed each time for the name to be
                    ' written into.
                    _temp_Value = New String("#", 116)
                    _temp_Int = 0
                    Res = Woher.GetEEPAxisInfo(i, _temp_Value, _temp_Int)
                    If Not _temp_Value.StartsWith(Chr(0), StringComparison.Ordinal) Then
                        ' Removing the null-and-# pair first and then every # leaves only the
                        ' written text. This also strips any # that is part of a real name.
                        _temp_Value = _temp_Value.Replace(Chr(0) & "#", "")
                        _temp_Value = _temp_Value.Replace("#", "")
                        If Pruefen = False Then
                            ' The two values are those of the axis with the number given.
                            Res = Woher.GetAxisInfo(_temp_Int, New String("#", 58), _axis1, _axis2)
                            ' Parts are joined with -#-. For example, number 3, name Tuer and
                            ' values 0 and 1 give 3-#-Tuer-#-0-#-1. With Pruefen set, only number
                            ' and name are kept and the second query is skipped.
                            Achsen_Lesen.Add(_temp_Int & "-#-" & _temp_Value & "-#-" & _axis1 & "-#-" & _axis2)
                        Else
                            Achsen_Lesen.Add(_temp_Int & "-#-" & _temp_Value)
                        End If

                        _Achsen_Counter += 1
                    Else
                        Exit For
                    End If
                Next
                ' The second pass runs only when the first one found no axis.
                If _Achsen_Counter = 0 Then
                    Dim axisname As String
                    Dim j As Integer


                    For j = 0 To 50
                        axisname = New String("#", 58)
                        ' In this pass the loop index itself serves as the axis number in each
                        ' entry.
                        _temp_Int = j
                        ' The values are reset each round, so an index whose call fills nothing
                        ' reports 0 rather than the previous axis's values.
                        _axis1 = 0
                        _axis2 = 0
                        Try
                            ' Any exception here ends the scan quietly and keeps the entries found
                            ' so far.
                            Res = Woher.GetAxisInfo(j, axisname, _axis1, _axis2)
                        Catch
                            Exit For
                        End Try
                        If Not axisname.StartsWith(Chr(0), StringComparison.Ordinal) Then
                            axisname = axisname.Replace(Chr(0) & "#", "")
                            axisname = axisname.Replace("#", "")
                            ' Names starting with _ or Basis are left out, but they do not end the
                            ' loop.
                            If Not axisname.StartsWith("_") And Not axisname.StartsWith("Basis") Then
                                If Pruefen = False Then
                                    Achsen_Lesen.Add(_temp_Int & "-#-" & axisname & "-#-" & _axis1 & "-#-" & _axis2)
                                Else
                                    Achsen_Lesen.Add(_temp_Int & "-#-" & axisname)
                                End If
                            End If
                        Else
                            Exit For
                        End If
                    Next
                End If

            End If

            ' Only this branch returns explicitly. The system-track branch runs to the end of the
            ' function and returns the empty list created at the start.
            Return Achsen_Lesen
        End If

    End Function

End Class
