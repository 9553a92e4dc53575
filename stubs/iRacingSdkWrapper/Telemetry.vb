' Stand-in for iRacingSdkWrapper's telemetry classes (see SdkWrapper.vb): one frame of the
' simulator's stand-in, its values parsed into the types yGrid reads.
Imports System.Globalization
Imports System.Reflection

Public Enum TrackSurfaces
    NotInWorld = -1
    OffTrack = 0
    InPitStall = 1
    AproachingPits = 2
    OnTrack = 3
End Enum

Public Enum SessionStates
    Invalid = 0
    GetInCar = 1
    Warmup = 2
    ParadeLaps = 3
    Racing = 4
    Checkered = 5
    CoolDown = 6
End Enum

''' <summary>
''' One telemetry value. Arrays are comma-separated, one entry a car, and hold 64 cars: those left
''' out are -1 (NotInWorld, or False). Enums are given by name or number.
''' </summary>
Public Class TelemetryValue(Of T)

    Public ReadOnly Property Value As T

    Public Sub New(Raw As String)
        Value = Parse(Raw, GetType(T))
    End Sub

    Public Function GetValue() As T
        Return Value
    End Function

    Private Shared Function Parse(Raw As String, ValueType As Type) As Object
        If ValueType.IsArray Then
            Dim Parts() As String = If(Raw, "").Split(","c)
            Dim Values As Array = Array.CreateInstance(ValueType.GetElementType, 64)
            For i As Integer = 0 To Values.Length - 1
                Values.SetValue(Parse(If(i < Parts.Length AndAlso Parts(i).Trim <> "", Parts(i), "-1"), ValueType.GetElementType), i)
            Next
            Return Values
        ElseIf String.IsNullOrWhiteSpace(Raw) Then
            Return If(ValueType.IsValueType, Activator.CreateInstance(ValueType), Nothing)
        ElseIf ValueType.IsEnum Then
            Return [Enum].Parse(ValueType, Raw.Trim, True)
        ElseIf ValueType Is GetType(Boolean) Then
            Return Raw.Trim = "1" OrElse Raw.Trim.ToLower = "true"
        End If
        Return Convert.ChangeType(Raw.Trim, ValueType, CultureInfo.InvariantCulture)
    End Function

End Class

''' <summary>
''' The raw values of one frame, by name.
''' </summary>
Public Class TelemetryInfo

    ''' <summary>
    ''' The value of that name, as a TelemetryValue.
    ''' </summary>
    Public Function GetField(Name As String) As Object
        Return Me.GetType().GetField(Name).GetValue(Me)
    End Function

    Public SessionNum As TelemetryValue(Of Integer)
    Public SessionState As TelemetryValue(Of SessionStates)
    Public SessionTime As TelemetryValue(Of Double)
    Public SessionTimeRemain As TelemetryValue(Of Double)
    Public SessionLapsRemain As TelemetryValue(Of Integer)
    Public Lap As TelemetryValue(Of Integer)
    ''' <summary>
    ''' 1 metric, 0 imperial.
    ''' </summary>
    Public DisplayUnits As TelemetryValue(Of Integer)
    ''' <summary>
    ''' Metres a second.
    ''' </summary>
    Public Speed As TelemetryValue(Of Single)
    Public RPM As TelemetryValue(Of Single)
    Public Clutch As TelemetryValue(Of Single)
    Public FuelLevel As TelemetryValue(Of Single)
    Public SteeringWheelAngle As TelemetryValue(Of Single)
    Public TrackTemp As TelemetryValue(Of Single)
    Public IsReplayPlaying As TelemetryValue(Of Boolean)
    Public ReplayPlaySpeed As TelemetryValue(Of Integer)
    Public PlayerCarIdx As TelemetryValue(Of Integer)
    Public PlayerTrackSurface As TelemetryValue(Of TrackSurfaces)
    Public PlayerCarDriverIncidentCount As TelemetryValue(Of Integer)

    Public CarIdxPosition As TelemetryValue(Of Integer())
    Public CarIdxClassPosition As TelemetryValue(Of Integer())
    Public CarIdxLap As TelemetryValue(Of Integer())
    Public CarIdxLapCompleted As TelemetryValue(Of Integer())
    ''' <summary>
    ''' The fraction of the lap, 0 to 1.
    ''' </summary>
    Public CarIdxLapDistPct As TelemetryValue(Of Single())
    Public CarIdxTrackSurface As TelemetryValue(Of TrackSurfaces())
    Public CarIdxOnPitRoad As TelemetryValue(Of Boolean())
    Public CarIdxGear As TelemetryValue(Of Integer())
    Public CarIdxRPM As TelemetryValue(Of Single())
    Public CarIdxSteer As TelemetryValue(Of Single())
    Public CarIdxEstTime As TelemetryValue(Of Single())
    Public CarIdxF2Time As TelemetryValue(Of Single())
    Public CarIdxLastLapTime As TelemetryValue(Of Single())
    Public CarIdxBestLapTime As TelemetryValue(Of Single())
    Public CarIdxBestLapNum As TelemetryValue(Of Integer())
    Public CarIdxFastRepairsUsed As TelemetryValue(Of Integer())

    ''' <summary>
    ''' Each value is parsed from the frame's text of the same name.
    ''' </summary>
    Public Sub New(Frame As Dictionary(Of String, String))
        For Each Field As FieldInfo In GetType(TelemetryInfo).GetFields()
            Dim Raw As String = Nothing
            Frame.TryGetValue(Field.Name, Raw)
            Field.SetValue(Me, Activator.CreateInstance(Field.FieldType, Raw))
        Next
    End Sub

End Class
