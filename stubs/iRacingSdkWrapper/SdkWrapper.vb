' Stand-in for iRacingSdkWrapper's SdkWrapper, written from yGrid's calls. The simulator itself is
' replaced by a folder of text files, named by the environment variable IRSDK_STANDIN_DIR:
' session.yaml (the session text) and telemetry.txt (frames of Name=value lines between --- lines).
Imports System.IO

Public Class SdkWrapper

    Public Enum EventRaiseTypes
        ''' <summary>
        ''' Events come on the thread that called Start, through its message loop.
        ''' </summary>
        CurrentThread
    End Enum

    Public Class SessionInfoUpdatedEventArgs
        Inherits EventArgs
        Public ReadOnly Property SessionInfo As SessionInfo
        Public Sub New(Info As SessionInfo)
            SessionInfo = Info
        End Sub
    End Class

    Public Class TelemetryUpdatedEventArgs
        Inherits EventArgs
        Public ReadOnly Property TelemetryInfo As TelemetryInfo
        Public Sub New(Info As TelemetryInfo)
            TelemetryInfo = Info
        End Sub
    End Class

    Public Event Connected As EventHandler
    Public Event Disconnected As EventHandler
    Public Event SessionInfoUpdated As EventHandler(Of SessionInfoUpdatedEventArgs)
    Public Event TelemetryUpdated As EventHandler(Of TelemetryUpdatedEventArgs)

    Public Property EventRaiseType As EventRaiseTypes = EventRaiseTypes.CurrentThread
    ''' <summary>
    ''' Telemetry updates a second, one frame each.
    ''' </summary>
    Public Property TelemetryUpdateFrequency As Double = 60
    Public ReadOnly Property IsRunning As Boolean
    Public ReadOnly Property IsConnected As Boolean

    Private WithEvents mvarTimer As New Windows.Forms.Timer
    Private mvarFrames As New List(Of Dictionary(Of String, String))
    Private mvarFrameIndex As Integer
    Private mvarSessionStamp As DateTime
    Private mvarSessionRequested As Boolean

    Public Sub Start()
        mvarTimer.Interval = Math.Max(1, CInt(1000 / TelemetryUpdateFrequency))
        _IsRunning = True
        mvarTimer.Start()
    End Sub

    ''' <summary>
    ''' Stops reading; the connection ends with it, without a Disconnected event.
    ''' </summary>
    Public Sub [Stop]()
        mvarTimer.Stop()
        _IsRunning = False
        _IsConnected = False
    End Sub

    Public Sub RequestSessionInfoUpdate()
        mvarSessionRequested = True
    End Sub

    Private Sub SetConnected(Value As Boolean)
        If Value = _IsConnected Then Exit Sub
        _IsConnected = Value
        If Value Then
            RaiseEvent Connected(Me, EventArgs.Empty)
        Else
            RaiseEvent Disconnected(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Each tick: connects while the folder holds session.yaml, raises SessionInfoUpdated on
    ''' connecting, when the file changes and when asked, then the next telemetry frame.
    ''' </summary>
    Private Sub mvarTimer_Tick(sender As Object, e As EventArgs) Handles mvarTimer.Tick
        Dim Folder As String = If(Environment.GetEnvironmentVariable("IRSDK_STANDIN_DIR"), "")
        Dim SessionFile As String = Path.Combine(Folder, "session.yaml")
        If Not File.Exists(SessionFile) Then
            SetConnected(False)
            Exit Sub
        End If

        If Not IsConnected Then
            mvarFrames = ReadFrames(Path.Combine(Folder, "telemetry.txt"))
            mvarFrameIndex = 0
            mvarSessionStamp = DateTime.MinValue
            SetConnected(True)
        End If

        Dim Stamp As DateTime = File.GetLastWriteTimeUtc(SessionFile)
        If Stamp <> mvarSessionStamp Or mvarSessionRequested Then
            mvarSessionStamp = Stamp
            mvarSessionRequested = False
            RaiseEvent SessionInfoUpdated(Me, New SessionInfoUpdatedEventArgs(New SessionInfo(File.ReadAllText(SessionFile))))
        End If

        If mvarFrames.Count > 0 And IsRunning Then
            RaiseEvent TelemetryUpdated(Me, New TelemetryUpdatedEventArgs(New TelemetryInfo(mvarFrames(mvarFrameIndex))))
            mvarFrameIndex = (mvarFrameIndex + 1) Mod mvarFrames.Count
        End If
    End Sub

    ''' <summary>
    ''' Frames of Name=value lines, a line --- between frames; a value that a frame leaves out keeps
    ''' the one before. Lines starting with # are comments.
    ''' </summary>
    Private Function ReadFrames(TelemetryFile As String) As List(Of Dictionary(Of String, String))
        Dim Frames As New List(Of Dictionary(Of String, String))
        If Not File.Exists(TelemetryFile) Then Return Frames
        Dim Frame As New Dictionary(Of String, String)
        Dim FrameHasLines As Boolean = False
        For Each Line As String In File.ReadAllLines(TelemetryFile).Concat({"---"})
            If Line.Trim = "---" Then
                If FrameHasLines Then Frames.Add(Frame)
                Frame = New Dictionary(Of String, String)(Frame)
                FrameHasLines = False
            ElseIf Line.Contains("=") And Not Line.StartsWith("#") Then
                Dim Pair() As String = Line.Split({"="c}, 2)
                Frame(Pair(0).Trim) = Pair(1).Trim
                FrameHasLines = True
            End If
        Next
        Return Frames
    End Function

End Class
