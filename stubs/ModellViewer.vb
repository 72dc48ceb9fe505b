''' <summary>
''' Stand-in for the simulator's 3D viewer control, which renders a model and answers questions
''' about it. It is not the viewer and renders nothing: it answers from the values its caller set
''' for the model it has "loaded", in the forms Modell_Auswerten_Alt and Achsen_Lesen call.
''' </summary>
Public Class ModellViewer

    Public Class Axis
        Public Name As String
        Public Number As Integer
        Public Min As Single
        Public Max As Single
    End Class

    Public filename As String
    Public AutoRotate As Integer = 1
    Public TrackId As Integer
    Public ModelInfo As Integer
    Public Cabin, Smoke, Dust, Fire, ImmoLight As Boolean
    Public VehicleLoad(1), Wind(1), UserTexture(2), Sound(3) As Boolean
    Public LOD(5) As Integer
    Public VehicleInfo(4), EngineInfo(3), Transmission(10) As Single
    Public EngineSlip, GearCount As Integer
    Public MaxSpeed As Single
    ''' <summary>The axes GetEEPAxisInfo lists, in order, each with the number of its axis.</summary>
    Public EEPAxes As New List(Of Axis)
    ''' <summary>All axes of the model, by number, as GetAxisInfo gives them.</summary>
    Public Axes As New List(Of Axis)

    Public Sub EnableAutoRotate(value As Integer)
        AutoRotate = value
    End Sub

    Public Function GetTrackId(ByRef id As Integer) As Boolean
        id = TrackId
        Return filename IsNot Nothing
    End Function

    Public Function GetModelInfo() As Integer
        Return ModelInfo
    End Function

    Public Function IsCabin() As Boolean
        Return Cabin
    End Function

    Public Function IsSmoke() As Boolean
        Return Smoke
    End Function

    Public Function IsDust() As Boolean
        Return Dust
    End Function

    Public Function IsFire() As Boolean
        Return Fire
    End Function

    Public Function IsImmoLight() As Boolean
        Return ImmoLight
    End Function

    Public Function IsVehicleLoad(ByRef a As Boolean, ByRef b As Boolean) As Boolean
        a = VehicleLoad(0) : b = VehicleLoad(1)
        Return True
    End Function

    Public Function IsWind(ByRef a As Boolean, ByRef b As Boolean) As Boolean
        a = Wind(0) : b = Wind(1)
        Return True
    End Function

    Public Function GetLODInfo(ByRef a As Integer, ByRef b As Integer, ByRef c As Integer, ByRef d As Integer, ByRef e As Integer, ByRef f As Integer) As Boolean
        a = LOD(0) : b = LOD(1) : c = LOD(2) : d = LOD(3) : e = LOD(4) : f = LOD(5)
        Return True
    End Function

    Public Function GetUserTextureInfo(ByRef a As Boolean, ByRef b As Boolean, ByRef c As Boolean) As Boolean
        a = UserTexture(0) : b = UserTexture(1) : c = UserTexture(2)
        Return True
    End Function

    Public Function IsSound(ByRef a As Boolean, ByRef b As Boolean, ByRef c As Boolean, ByRef d As Boolean) As Boolean
        a = Sound(0) : b = Sound(1) : c = Sound(2) : d = Sound(3)
        Return True
    End Function

    Public Function GetVehicleInfo(ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef d As Single, ByRef e As Single) As Boolean
        a = VehicleInfo(0) : b = VehicleInfo(1) : c = VehicleInfo(2) : d = VehicleInfo(3) : e = VehicleInfo(4)
        Return True
    End Function

    Public Function GetVehicleEngineInfo(ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef d As Single, ByRef slip As Integer) As Boolean
        a = EngineInfo(0) : b = EngineInfo(1) : c = EngineInfo(2) : d = EngineInfo(3) : slip = EngineSlip
        Return True
    End Function

    Public Function GetMaxSpeed() As Single
        Return MaxSpeed
    End Function

    Public Function GetVehicleTransmissionInfo(ByRef count As Integer, ByRef a As Single, ByRef b As Single, ByRef c As Single, ByRef d As Single, ByRef e As Single, ByRef f As Single, ByRef g As Single, ByRef h As Single, ByRef i As Single, ByRef j As Single, ByRef k As Single) As Boolean
        count = GearCount
        a = Transmission(0) : b = Transmission(1) : c = Transmission(2) : d = Transmission(3)
        e = Transmission(4) : f = Transmission(5) : g = Transmission(6) : h = Transmission(7)
        i = Transmission(8) : j = Transmission(9) : k = Transmission(10)
        Return True
    End Function

    Public Function GetEEPAxisInfo(index As Integer, ByRef name As String, ByRef number As Integer) As Boolean
        If index >= EEPAxes.Count Then Return WriteName(name, "")
        number = EEPAxes(index).Number
        Return WriteName(name, EEPAxes(index).Name)
    End Function

    Public Function GetAxisInfo(number As Integer, ByRef name As String, ByRef min As Single, ByRef max As Single) As Boolean
        If number < 0 Or number >= Axes.Count Then Return WriteName(name, "")
        min = Axes(number).Min
        max = Axes(number).Max
        Return WriteName(name, Axes(number).Name)
    End Function

    ''' <summary>Writes text into the buffer as a C string: its characters, then a NUL, the rest
    ''' of the buffer left as it was. An empty text leaves only the NUL at the start.</summary>
    Private Shared Function WriteName(ByRef buffer As String, text As String) As Boolean
        buffer = text & Chr(0) & buffer.Substring(Math.Min(buffer.Length, text.Length + 1))
        Return text <> ""
    End Function

End Class
