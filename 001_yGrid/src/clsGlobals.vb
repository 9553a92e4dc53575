' Holds the application-wide state: fixed font and offtrack limits, switches that choose which
' windows and features run, colours for the grid and gauges, and shared info objects created once
' when the module loads. The single clsGlobals instance cGlobals carries the latest telemetry
' snapshot and the player's identifiers. Its speed and driving checks read cGlobals.Telem, so
' Telem must be assigned before they are called or they fail on a null reference.
Imports LibLorbeto
Imports LibLorbetoWin.Globals

Public Module modGlobals

    Public Const DefaultFontSize As Integer = 9

    Public Const MinFontSize As Integer = 7
    Public Const MaxFontSize As Integer = 14
    Public Const OfftrackSecondsHeld As Integer = 5

    Public Const DblQuote As Char = """"c

    Public GapCounter As Double = 0.0
    Public EnableGridUpdates As Boolean = False

    ''' <summary>
    ''' Module-level instance that other code reaches, including clsGlobals' own methods; its fields
    ''' start with the sentinel values below.
    ''' </summary>
    Public cGlobals As New clsGlobals()

    Public DATAPATH As String = ""

    Public Settings_File As String = ""

    'global stash of stuff
    Public cConv As New clsConverter()

    Public cWeekendInfo As New clsWeekendInfo
    Public cSessionInfo As New clsSessionInfo
    Public cDriverInfo As New clsDriverInfo

    Public PlayerCar As New clsPlayerCar()

    'grid
    Public GridBGColour As Color = Color.Black
    Public GridFGColour As Color = Color.White

    Public clr_DefaultDriver As Color = Color.LightGray
    Public clr_NotInWorld As Color = cColours.Grey50
    Public clr_OffTrack As Color = Color.Yellow
    Public clr_ProxBG As Color = Color.Red
    Public clr_ProxBGLow As Color = Color.Brown
    Public clr_Pits As Color = cColours.Grey40

    ''' <summary>
    ''' Chooses metric or imperial units for displayed speeds and distances, read by
    ''' PlayerSpeedKPHorMPH and the warning form's labels.
    ''' </summary>
    Public Metric As Boolean = True

    Public clr_PlayerDriverListFG As Color = Color.White
    Public clr_PlayerDriverListBG As Color = Color.FromArgb(40, 40, 40)
    Public clr_PlayerRelativeFG As Color = Color.Yellow

    Public clr_FasterLap As Color = Color.Orange
    Public clr_SlowerLap As Color = Color.LightGreen
    Public clr_NoLapTime As Color = Color.LightGray

    Public clr_LowFuelFG As Color = Color.Orange
    Public clr_LowFuelBG As Color = Color.Black

    Public clr_LapDown As Color = Color.DeepSkyBlue
    Public clr_LapUp As Color = Color.Orange
    Public clr_SameLap As Color = Color.LightGray

    Public clr_ShifterGreen As Color = Color.LightGreen
    Public clr_ShifterYellow As Color = Color.Yellow
    Public clr_ShifterRed As Color = Color.Red
    Public clr_ShifterBlink As Color = Color.Purple

    Public clr_ClutchBG As Color = Color.Blue
    Public clr_ClutchFG As Color = Color.White

    Public UpdatesPerSecond As Integer = 2
    Public DebugUpdatesPerSecond As Integer = 2

    Public DebugCarNum As Integer = 469

    Public UseDebugForm As Boolean = False
    Public UseYamlForm As Boolean = False

    Public UsePlayerForm As Boolean = True
    Public UseRelativeForm As Boolean = True
    Public UseEntriesForm As Boolean = True
    Public UseTrackForm As Boolean = True
    Public UseHazardForm As Boolean = True
    Public UsePitSpeedForm As Boolean = True
    Public UseAlertsBar As Boolean = True
    Public UseTiming As Boolean = True

    Public UseShiftLights As Boolean = True
End Module

Public Class clsGlobals
    Public Telem As iRacingSdkWrapper.TelemetryInfo

    ''' <summary>
    ''' -1 marks a value not yet known; SessionId and the three player identifiers start there.
    ''' </summary>
    Public SessionId As Integer = -1

    ''' <summary>
    ''' Starts at 9999 so the first valid lap below that passed to CompareToLowest replaces it,
    ''' together with LowestDriverCarnum.
    ''' </summary>
    Public LowestOverall As Single = 9999

    Public LowestDriverCarnum As Integer = 9999

    Public PlayerCarNum As Integer = -1
    Public PlayerCarIDX As Integer = -1
    Public PlayerUserID As Integer = -1

    Public PlayerUIFont As Font = cUIFont.UIFont
    Public RelativeUIFont As Font = cUIFont.UIFont
    Public DriversUIFont As Font = cUIFont.UIFont

    ''' <summary>
    ''' Nothing on a Single is 0, so this starts at zero.
    ''' </summary>
    Public HighestEST As Single = Nothing

    ''' <summary>
    ''' Converts the telemetry speed with cConv's kilometre or mile conversion depending on Metric,
    ''' reading the shared cGlobals instance rather than Me.
    ''' </summary>
    Public Function PlayerSpeedKPHorMPH() As Single
        If Metric Then
            Return cConv.MPSToKMH(cGlobals.Telem.Speed.Value)
        Else
            Return cConv.MPSToMPH(cGlobals.Telem.Speed.Value)
        End If
    End Function

    Public Function PlayerIsDriving() As Boolean
        ' And does not short-circuit, so all three tests run; the player is not driving only when
        ' stationary, in gear 0 and with the wheel exactly centred, e.g. speed 0, gear 0 and angle
        ' 0.01 still returns True unless the car is not in world.
        If PlayerSpeedKPHorMPH() <= 0 And cGlobals.Player.CurrentGear = 0 And cGlobals.Telem.SteeringWheelAngle.Value = 0 Then
            Return False

        ElseIf Player.TrackSurface = iRacingSdkWrapper.TrackSurfaces.NotInWorld Then
            Return False
        Else
            Return True
        End If

    End Function

    Public ReadOnly Property Player As clsDriver
        Get
            Try
                ' A failed lookup returns an empty clsDriver instead of throwing, so
                ' PlayerIsDriving and other callers see default values.
                Return cDriverInfo.DriverByCarIDX(PlayerCarIDX.ToString)
            Catch ex As Exception
                Return New clsDriver
            End Try
        End Get

    End Property

    Public Sub CompareToLowest(ByVal Carnum As Integer, ByVal QuickestLap As Single)
        'need to ignore -1 'unknown' lap times reported by iracingprovider
        If QuickestLap = -1 Or Carnum = -1 Then
            Exit Sub

        ElseIf QuickestLap < LowestOverall Then
            LowestDriverCarnum = Carnum
            LowestOverall = QuickestLap
        End If
    End Sub
End Class
