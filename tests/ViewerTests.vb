''' <summary>
''' Builds a ModellViewer with fixed values and checks how Modell_Auswerten_Alt folds it into a
''' Daten_Modell and how Achsen_Lesen turns it into strings. Viewer takes the LOD array as its
''' argument, numbers four axes 0 to 3 with Min equal to the number and Max ten times it, and makes
''' Stromabnehmer then Tür the EEP axes. The results keep that EEP axis order. Achsen_Lesen writes
''' its sections in its own order, not the order the request names them in.
''' </summary>
Public Class ViewerTests
    Private ReadOnly Ini As New MyFunc.IniFileAccess

    Private Shared Function Viewer(ParamArray lod As Integer()) As ModellViewer
        Dim v As New ModellViewer With {.TrackId = 7, .Cabin = True, .Fire = True, .MaxSpeed = 120, .GearCount = 2, .EngineSlip = 3}
        v.LOD = lod
        v.VehicleLoad(1) = True
        v.Wind(0) = True
        v.UserTexture(2) = True
        v.Sound(1) = True
        v.VehicleInfo(0) = 80
        v.EngineInfo(0) = 900
        v.Transmission(0) = 0.5
        v.Transmission(1) = 4
        For Each a In {"Tür", "_Hilfe", "Basis", "Stromabnehmer"}
            v.Axes.Add(New ModellViewer.Axis With {.Name = a, .Number = v.Axes.Count, .Min = v.Axes.Count, .Max = 10 * v.Axes.Count})
        Next
        v.EEPAxes.Add(v.Axes(3))
        v.EEPAxes.Add(v.Axes(0))
        Return v
    End Function

    Private Shared Function Lods(d As MyFunc.Daten_Modell) As Integer()
        ' Single throws unless exactly one Lod entry was produced.
        Dim l = d.Lod.Single()
        Return {l.AnzahlLod, l.Lod0, l.Lod1, l.Lod2, l.Lod3, l.Lod4}
    End Function

    <Fact>
    Public Sub Modell_Auswerten_Alt_ReturnsTheLoadedModel()
        Dim v = Viewer(0, 150, 40, 30, 20, 10)
        Dim d As MyFunc.Daten_Modell = Ini.Modell_Auswerten_Alt(v, "C:\Modell.3dm", 0)
        Assert.Equal("C:\Modell.3dm", v.filename)
        Assert.Equal(0, v.AutoRotate)
        Assert.Equal(7, d.TrackID)
        Assert.Equal({True, False, False, True, False, True, False, True, False},
                     {d.isCabin, d.isSmoke, d.isDust, d.isFire, d.isLight, d.isBefahrbar, d.isBeladbar, d.isWindeinfluss, d.isZugeinfluss})
        ' LOD 150, 40, 30, 20, 10 has four differing steps, so the count is three and the last
        ' value is the remainder: 150 − (40 + 30 + 20 + 10) = 50.
        Assert.Equal({3, 40, 30, 20, 10, 50}, Lods(d))
        Assert.Equal({False, False, True}, d.UserTexture)
        Assert.True(d.Sound.Single().VehicleSnd)
        Assert.False(d.Sound.Single().AxisSnd)
        Dim p = d.Leistung.Single()
        ' Weight, power and wheel radius come from the first slot of VehicleInfo, EngineInfo and
        ' Transmission, and the first gear from Transmission(1).
        Assert.Equal({80, 900, 120, 0.5, 4}, {p.fWeight, p.fPower, p.fMaxSpeed, p.fWheelRadius, p.fGear1})
        Assert.Equal({3, 2}, {p.iSkid, p.iGearCnt})
        ' The axis list ends at the first name that starts with a NUL.
        Assert.Equal({"3 Stromabnehmer 3 30", "0 Tür 0 0"},
                     d.Achsen.Select(Function(a) $"{a.AchsenNummer} {a.AchsenName} {a.FMin} {a.fMax}"))
    End Sub

    <Theory>
    <InlineData(100, 40, 40, 20, 10, 0, 40, 0, 0, 0, 0)>
    <InlineData(100, 40, 30, 20, 20, 2, 40, 30, 20, 0, 0)>
    <InlineData(100, 0, 30, 20, 10, 3, 100, 30, 20, 10, -60)>
    <InlineData(100, 40, 30, 0, 10, 1, 40, 30, 0, 0, 0)>
    Public Sub Modell_Auswerten_Alt_FoldsTheLodLevels(l1 As Integer, l2 As Integer, l3 As Integer, l4 As Integer, l5 As Integer,
                                                   count As Integer, lod0 As Integer, lod1 As Integer, lod2 As Integer, lod3 As Integer, lod4 As Integer)
        Dim d As MyFunc.Daten_Modell = Ini.Modell_Auswerten_Alt(Viewer(0, l1, l2, l3, l4, l5), "m.3dm", 0)
        ' A repeated level ends the steps: 40, 40 gives none, and 20, 20 gives two. A zero second
        ' level takes the first one's place, so 100, 0, 30, 20, 10 gives lod0 100 and a remainder
        ' of 100 − 160 = −60.
        Assert.Equal({count, lod0, lod1, lod2, lod3, lod4}, Lods(d))
    End Sub

    <Fact>
    Public Sub TrackIdZero_FallsBackToHalfTheModelInfoRoundedToEven()
        Dim v = Viewer(0, 100, 40, 30, 20, 10)
        v.TrackId = 0
        v.ModelInfo = 5
        ' Half of ModelInfo rounds to even: 5 gives 2.5, so 2, and 7 gives 3.5, so 4.
        Assert.Equal(2, CType(Ini.Modell_Auswerten_Alt(v, "m.3dm", 0), MyFunc.Daten_Modell).TrackID)
        v.ModelInfo = 7
        Assert.Equal({"4"}, Ini.Achsen_Lesen(v, "m.3dm", "GleisID", False))
    End Sub

    <Fact>
    Public Sub Modell_Auswerten_Alt_GivesUpOnAModelThatNeverLoads()
        Dim v = Viewer(0, 100, 40, 30, 20, 10)
        v.TrackId = -1
        ' The call runs on a task so that a hang fails the test after 30 seconds rather than
        ' blocking it.
        Dim task = Threading.Tasks.Task.Run(Function() Ini.Modell_Auswerten_Alt(v, "m.3dm", 0))
        Assert.True(task.Wait(30000))
        Assert.Equal(-1, CType(task.Result, MyFunc.Daten_Modell).TrackID)
    End Sub

    <Fact>
    Public Sub Achsen_Lesen_ListsTheAskedSections()
        Dim v = Viewer(0, 1000, 400, 300, 200, 100)
        Dim result = Ini.Achsen_Lesen(v, "C:\Resourcen\Modell.3dm", "Achsen Lod Kabine Sound", False)
        ' Lod values come first, then five flags, then the long axis form. Steps summing to the
        ' full 1000 leave a remainder of 0.
        Assert.Equal({"3", "400", "300", "200", "100", "0", "True", "False", "True", "False", "False",
                      "3-#-Stromabnehmer-#-3-#-30", "0-#-Tür-#-0-#-0"}, result)
        ' A zero level ends the steps like a repeated one.
        Assert.Equal({"1", "40", "30", "0", "0", "0"}, Ini.Achsen_Lesen(Viewer(0, 100, 40, 30, 0, 10), "m.3dm", "Lod", False))
    End Sub

    <Fact>
    Public Sub Achsen_Lesen_GivesTheShortAxisFormWhenChecking()
        Dim v = Viewer(0, 1)
        Assert.Equal({"3-#-Stromabnehmer", "0-#-Tür"}, Ini.Achsen_Lesen(v, "C:\Resourcen\Modell.3dm", "Achsen", True))
        ' Only without EEP axes are all axes scanned, skipping "_" and "Basis" names.
        v.EEPAxes.Clear()
        Assert.Equal({"0-#-Tür", "3-#-Stromabnehmer"}, Ini.Achsen_Lesen(v, "C:\Resourcen\Modell.3dm", "Achsen", True))
    End Sub

    <Fact>
    Public Sub Achsen_Lesen_ReadsNothingForSystemTrackObjects()
        ' A model under Gleisobjekte\System yields an empty list whatever sections are asked.
        Assert.Empty(Ini.Achsen_Lesen(Viewer(0, 1), "C:\Resourcen\Gleisobjekte\System\Prellbock.3dm", "Achsen Lod", False))
    End Sub
End Class
