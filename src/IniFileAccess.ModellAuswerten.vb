' Reads a model's properties from a late-bound viewer object and copies them into plain data
' classes; it also checks for a running process by name. Modell_Auswerten_Alt gives the object a
' file name and waits. It then polls until a track ID appears, and queries flags, LOD levels, user
' textures, sound, vehicle performance and up to 51 axes into one Daten_Modell. The Daten_ classes
' below are public-field holders with no behaviour, and their lists are created at construction.
Imports System.IO
Imports System.Threading

Partial Public Class IniFileAccess
    ''' <summary>
    ''' As a Structure, a copy or an assignment of Datensatz duplicates all of its fields rather
    ''' than sharing one instance.
    ''' </summary>
    Structure Datensatz
        Dim A_INI_Name As String
        Dim A_INF_Name As String
        Dim A_INI_Path As String
        Dim A_INF_Path As String
        Dim A_Gespeichert As Boolean
        Dim A_Loeschen As Boolean
        Dim A_Speichern As Boolean
        Dim H_Kompletter_Name As String
        Dim H_Name As String
        Dim H_ID As Integer
        Dim H_Name_GER As String
        Dim H_IconID As Integer
        Dim D_Kompletter_Name As String
        Dim D_Name As String
        Dim D_ID As Integer
        Dim D_Name_GER As String
        Dim D_FilterSection As String
        Dim D_ScanPath As Object
        Dim D_Types As Object
        Dim D_Icons As Object
    End Structure

    ''' <summary>
    ''' Woher is typed Object, so every member call on it is resolved at run time under Option
    ''' Strict Off, and a missing member throws MissingMemberException. The result is also returned
    ''' as Object, so callers must cast it to Daten_Modell.
    ''' </summary>
    Public Function Modell_Auswerten_Alt(Woher As Object, Dateiname As String, WarteZeit As Int32) As Object
        Dim ModellDaten As New Daten_Modell
        ' These locals receive values only through ByRef arguments of late-bound calls, which copy
        ' them back after each call; anything a call does not write keeps its default of False or
        ' 0.
        Dim bel As Boolean, entl As Boolean, geh As Boolean, zugl As Boolean
        Dim UTex1 As Boolean, UTex2 As Boolean, UTex3 As Boolean
        Dim sndAx As Boolean, sndVeh As Boolean, sndDeb As Boolean, sndWat As Boolean
        ' Alle verwendeten Daten
        Dim Weight As Single, MaxBrk As Single, Brake As Single
        Dim BumperVo As Single, BumperSc As Single
        Dim GearCnt As Integer, WheelRadius As Single
        Dim Gear1 As Single, Gear2 As Single, Gear3 As Single
        Dim Gear4 As Single, Gear5 As Single, Gear6 As Single
        Dim Gear7 As Single, Gear8 As Single, Gear9 As Single
        Dim Gear10 As Single
        Dim Power As Single, Ratio1 As Single, Ratio2 As Single
        Dim Ratio3 As Single, Slip As Int32
        Dim fVMax As Single

        Dim ModelLOD0 As Integer, ModelLOD1 As Integer
        Dim ModelLOD2 As Integer, ModelLOD3 As Integer, ModelLOD4 As Integer
        Dim LOD1 As Integer, LOD2 As Integer
        Dim LOD3 As Integer, LOD4 As Integer, LOD5 As Integer
        Dim LODtest As Integer, ModelLODAnzahl As Integer
        Dim fMin As Single, fMax As Single
        Dim AchsenNummer As Integer
        Dim Achse As Daten_Achsen
        Dim AchsenPuffer As String, AchsenPufferRe As String
        Woher.filename = Dateiname
        Woher.EnableAutoRotate(0)
        System.Threading.Thread.Sleep(WarteZeit) 'Wartezeit verändern !!!!!!!!!!!!!!!
        ' TrackID ermitteln
        Dim TrackIDGet As Integer = -1
        ' Each query's return value lands here and is overwritten by the next, so the flow never
        ' branches on whether a query succeeded.
        Dim ModelGeladen As Boolean
        Dim Versuche As Integer = 0
        ' The loop asks every 10 ms until the viewer writes a TrackID of 0 or more, for at most 10
        ' seconds; a model that has not loaded by then keeps TrackID -1. A returned 0 is replaced
        ' by GetModelInfo / 2, rounded half to even into an Integer, so 5 gives 2.5 and is stored
        ' as 2.
        Do
            ModelGeladen = Woher.GetTrackId(TrackIDGet)
            If TrackIDGet = 0 Then
                TrackIDGet = Woher.GetModelInfo / 2
                ModellDaten.TrackID = TrackIDGet
            Else
                ModellDaten.TrackID = TrackIDGet
            End If
            If TrackIDGet <= -1 Then System.Threading.Thread.Sleep(10)
            Versuche += 1
        Loop While TrackIDGet <= -1 And Versuche < 1000

        System.Threading.Thread.Sleep(100)
        ModellDaten.isCabin = Woher.IsCabin ' Ist es ein Fahrzeug?
        ModellDaten.isSmoke = Woher.IsSmoke ' Hat es Rauch?
        ModellDaten.isDust = Woher.IsDust   ' Hat es Staub?
        ModellDaten.isFire = Woher.IsFire   ' Hat es FEUER?
        ModellDaten.isLight = Woher.IsImmoLight ' Hat es Licht?
        ModelGeladen = Woher.IsVehicleLoad(bel, geh)
        ModellDaten.isBeladbar = bel
        ModellDaten.isBefahrbar = geh
        ModelGeladen = Woher.IsWind(entl, zugl)
        ModellDaten.isWindeinfluss = entl
        ModellDaten.isZugeinfluss = zugl

        ' LOD-Daten Anlage lesen
        ModelGeladen = Woher.GetLODInfo(LODtest, LOD1, LOD2, LOD3, LOD4, LOD5)
        ' Example: LOD1=100, LOD2=40, LOD3=30, LOD4=20 and LOD5=5 give Lod0..Lod3 = 40, 30, 20, 5
        ' and a count of 3 after the checks below, with Lod4 = 100-40-30-20-5 = 5. With LOD5=0 the
        ' count is 2, and Lod3 and Lod4 stay 0.
        ModelLOD0 = LOD2 : ModelLOD1 = LOD3 : ModelLOD2 = LOD4 : ModelLOD3 = LOD5 : ModelLOD4 = 0
        ModelLODAnzahl = 0
        ' When LOD2 and LOD3 are both 0, Lod0 takes LOD1 and the first check below zeroes the
        ' rest, so the count stays 0.
        If LOD2 = 0 Then ModelLOD0 = LOD1
        ' In these single-line Ifs every colon-separated statement after Else belongs to the Else
        ' branch. A level equal to the one before it, or a zero level, zeroes that level and all
        ' later ones.
        If ModelLOD0 <> ModelLOD1 And ModelLOD1 <> 0 Then ModelLODAnzahl += 1 Else ModelLOD1 = 0 : ModelLOD2 = 0 : ModelLOD3 = 0
        If ModelLOD1 <> ModelLOD2 And ModelLOD2 <> 0 Then ModelLODAnzahl += 1 Else ModelLOD2 = 0 : ModelLOD3 = 0
        ' Lod4 is set only when Lod3 is set and differs from Lod2, otherwise it stays 0.
        If ModelLOD2 <> ModelLOD3 And ModelLOD3 <> 0 Then ModelLODAnzahl += 1 : ModelLOD4 = LOD1 - ModelLOD0 - ModelLOD1 - ModelLOD2 - ModelLOD3 Else ModelLOD3 = 0

        Dim ModelLOD As New Daten_LOD
        ModelLOD.AnzahlLod = ModelLODAnzahl
        ModelLOD.Lod0 = ModelLOD0
        ModelLOD.Lod1 = ModelLOD1
        ModelLOD.Lod2 = ModelLOD2
        ModelLOD.Lod3 = ModelLOD3
        ModelLOD.Lod4 = ModelLOD4
        ' Lod, Sound and Leistung each get exactly one entry per call, and UserTexture gets three,
        ' at indexes 0 to 2 in the order UTex1 to UTex3.
        ModellDaten.Lod.Add(ModelLOD)

        ' Usertextur ermitteln
        ModelGeladen = Woher.GetUserTextureInfo(UTex1, UTex2, UTex3)
        ModellDaten.UserTexture.Add(UTex1)
        ModellDaten.UserTexture.Add(UTex2)
        ModellDaten.UserTexture.Add(UTex3)

        ' Sound ermitteln
        ModelGeladen = Woher.IsSound(sndAx, sndVeh, sndDeb, sndWat)
        Dim Sound As New Daten_Sound
        Sound.AxisSnd = sndAx
        Sound.VehicleSnd = sndVeh
        Sound.DebrisSnd = sndDeb
        Sound.WaterSnd = sndWat
        ModellDaten.Sound.Add(Sound)

        ' Leistungsdaten ermitteln
        ModelGeladen = Woher.GetVehicleInfo(Weight, MaxBrk, Brake, BumperVo, BumperSc)
        ModelGeladen = Woher.GetVehicleEngineInfo(Power, Ratio1, Ratio2, Ratio3, Slip)
        fVMax = Woher.GetMaxSpeed
        ' All ten gear variables are passed whatever GearCnt reports, so gears the call does not
        ' write stay 0.
        ModelGeladen = Woher.GetVehicleTransmissionInfo(GearCnt, WheelRadius, Gear1, Gear2, Gear3, Gear4, Gear5, Gear6, Gear7, Gear8, Gear9, Gear10)
        Dim Leistung As New Daten_Leistung
        Leistung.fWeight = Weight
        Leistung.fMaxBreaks = MaxBrk
        Leistung.fMaxSpeed = fVMax
        Leistung.fBreaks = Brake
        Leistung.fFrontBumper = BumperVo
        Leistung.fBackBumper = BumperSc
        Leistung.fPower = Power
        Leistung.fRatioU1 = Ratio1
        Leistung.fRatioU2 = Ratio2
        Leistung.fRatioU3 = Ratio3
        Leistung.iSkid = Slip
        Leistung.iGearCnt = GearCnt
        Leistung.fWheelRadius = WheelRadius
        Leistung.fGear1 = Gear1
        Leistung.fGear2 = Gear2
        Leistung.fGear3 = Gear3
        Leistung.fGear4 = Gear4
        Leistung.fGear5 = Gear5
        Leistung.fGear6 = Gear6
        Leistung.fGear7 = Gear7
        Leistung.fGear8 = Gear8
        Leistung.fGear9 = Gear9
        Leistung.fGear10 = Gear10
        ModellDaten.Leistung.Add(Leistung)


        ' ======= Achsdaten ermitteln +++++++++++++++++++++++++++++++++++

        For j As Integer = 0 To 50
            Achse = New Daten_Achsen
            ' The 116 '#' characters pad each buffer. Clean-up below turns a returned "Name" + NUL
            ' + "####" into "Name" by first removing NUL+'#' pairs and then every remaining '#',
            ' so any '#' inside a real name is lost too.
            AchsenPuffer = New String("#"c, 116)
            AchsenPufferRe = New String("#"c, 116)
            AchsenNummer = 0
            ' AchsenNummer is reset every pass, but fMin and fMax are not, so they carry the
            ' previous pass's values unless GetAxisInfo writes them.
            ModelGeladen = Woher.GetEEPAxisInfo(j, AchsenPuffer, AchsenNummer)

            ModelGeladen = Woher.GetAxisInfo(AchsenNummer, AchsenPufferRe, fMin, fMax)
            ' A leading NUL marks that no axis exists at index j. GetAxisInfo above has already
            ' run for that index before this check ends the loop.
            If AchsenPuffer.StartsWith(vbNullChar, StringComparison.Ordinal) = False Then
                AchsenPuffer = AchsenPuffer.Replace(vbNullChar + "#", "")
                AchsenPuffer = AchsenPuffer.Replace("#", "")
                Achse.AchsenNummer = AchsenNummer
                Achse.AchsenName = AchsenPuffer
                Achse.fMax = fMax
                Achse.FMin = fMin
                ModellDaten.Achsen.Add(Achse)
            Else
                Exit For
            End If
        Next
        Return ModellDaten
    End Function

    ''' <summary>
    ''' Walks the running processes and returns True at the first match; it returns False when
    ''' nothing matches, including when the process list is empty.
    ''' </summary>
    Public Function IstEEPgestartet(ByVal _EEPVersion As Integer) As Boolean

        Dim processList() As Process

        IstEEPgestartet = False
        ' Laufende Prozesse abrufen und in ProzessListe hinzufügen
        processList = System.Diagnostics.Process.GetProcesses()
        Dim process As Process
        ' Version 100 is mapped to 10, so the names compared end in "10" rather than "100".
        If _EEPVersion = 100 Then _EEPVersion = 10
        For Each process In processList
            ' For version 17, names ending in "17", "17_DEV", "17X64" and "17DEV_X64" match in any
            ' letter case through UCase. The last comparison, ending in "17Dev", is case-sensitive
            ' and catches that mixed-case spelling, which UCase turns into "17DEV", a form absent
            ' from the list.
            If UCase(process.ProcessName) = "EEP" + CStr(_EEPVersion) Or
               UCase(process.ProcessName) = "EEP" + CStr(_EEPVersion) + "_DEV" Or
               UCase(process.ProcessName) = "EEP" + CStr(_EEPVersion) + "X64" Or
               UCase(process.ProcessName) = "EEP" + CStr(_EEPVersion) + "DEV_X64" Or
               process.ProcessName = "EEP" + CStr(_EEPVersion) + "Dev" Then
                IstEEPgestartet = True
                Exit For
            End If
        Next

    End Function

End Class


''' <summary>
''' Holds public fields only, with no logic; a new instance starts with 0, False and Nothing.
''' </summary>
Public Class Daten_HomeNos
    Public Version As Int32
    Public HNVersion As Int32
    Public VersionVorhanden As Boolean
    Public AppPath As String
    Public Directory As String
    Public Init As String
    Public Modelle As String
    Public Parallels As String
    Public PathBG As String
    Public PathKONL As String
    Public PathKONS As String
    Public PathMOD2 As String
    Public PathMODL As String
    Public PathMODS As String
    Public PathMOVL As String
    Public PathMOVS As String
End Class

''' <summary>
''' Holds public fields only, with no logic; a new instance starts with 0, False and Nothing.
''' </summary>
Public Class Daten_Start
    Public EEPVersion As Int32
    Public EEP_ResPath As String
    Public EEPPath As String
    Public EEPSubVersion As Int32
    Public FensterFrei As Boolean
    Public ExTraWert As String
    Public LetzteAnlage As String
    Public VersionVorhanden As Boolean
End Class

''' <summary>
''' The lists are created with the object, so Modell_Auswerten_Alt can Add to them without null
''' checks. Achsen holds 0 to 51 entries in the order they were queried.
''' </summary>
Public Class Daten_Modell
    Public isCabin As Boolean
    Public isSmoke As Boolean
    Public isDust As Boolean
    Public isFire As Boolean
    Public isLight As Boolean
    Public isBefahrbar As Boolean
    Public isBeladbar As Boolean
    Public isWindeinfluss As Boolean
    Public isZugeinfluss As Boolean
    Public Lod As New List(Of Daten_LOD)
    Public TrackID As Int32
    Public UserTexture As New List(Of Boolean)
    Public Sound As New List(Of Daten_Sound)
    Public Leistung As New List(Of Daten_Leistung)
    Public Achsen As New List(Of Daten_Achsen)
End Class

''' <summary>
''' Filled by one-to-one copies from the vehicle, engine, maximum-speed and transmission queries.
''' </summary>
Public Class Daten_Leistung
    Public fWeight As Single
    Public fMaxBreaks As Single
    Public fBreaks As Single
    Public fFrontBumper As Single
    Public fBackBumper As Single
    Public fPower As Single
    Public fRatioU1 As Single
    Public fRatioU2 As Single
    Public fRatioU3 As Single
    Public fMaxSpeed As Single
    Public fWheelRadius As Single
    Public fGear1 As Single
    Public fGear2 As Single
    Public fGear3 As Single
    Public fGear4 As Single
    Public fGear5 As Single
    Public fGear6 As Single
    Public fGear7 As Single
    Public fGear8 As Single
    Public fGear9 As Single
    Public fGear10 As Single
    Public iSkid As Integer
    Public iGearCnt As Integer
End Class

''' <summary>
''' Holds one axis as returned by the index query, with the range reported by GetAxisInfo.
''' </summary>
Public Class Daten_Achsen
    Public AchsenNummer As Integer
    Public AchsenName As String
    Public fMax As Single
    Public FMin As Single
End Class

''' <summary>
''' Holds the four flags filled by one IsSound query.
''' </summary>
Public Class Daten_Sound
    Public AxisSnd As Boolean
    Public VehicleSnd As Boolean
    Public DebrisSnd As Boolean
    Public WaterSnd As Boolean
End Class

''' <summary>
''' AnzahlLod counts the levels after Lod0 that passed the distinctness checks, from 0 to 3. Lod4 is
''' the remainder of LOD1 after subtracting Lod0 to Lod3, and it stays 0 unless Lod3 is set.
''' </summary>
Public Class Daten_LOD
    Public AnzahlLod As Integer
    Public Lod0 As Integer
    Public Lod1 As Integer
    Public Lod2 As Integer
    Public Lod3 As Integer
    Public Lod4 As Integer
End Class
