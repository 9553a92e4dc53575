' Connects to the iRacing telemetry SDK through SdkWrapper and turns its session-info and
' telemetry events into updates for shared data objects and the overlay windows that cDraw
' manages. Session-info updates reset state when the session ID changes, reparse the raw YAML and
' set GotSession. Telemetry updates are ignored until GotSession is set, and otherwise refresh
' driver data, redraw and switch EnableGridUpdates on or off. A 5-second timer asks for fresh
' session info when none has arrived. The form also loads and saves settings, starts and stops the
' wrapper, and records a downloaded update so it runs when the program exits.
Imports System.Reflection
Imports iRacingSdkWrapper
Imports LibLorbeto
Imports LibLorbetoWin
Imports LibLorbetoWin.App
Imports LibLorbetoWin.Globals.modGlobals

Public Class frmMain
    ''' <summary>
    ''' Load replaces this instance, and WithEvents moves the Handles bindings below onto the new
    ''' object.
    ''' </summary>
    Private WithEvents Wrapper As New SdkWrapper
    Private WithEvents cDraw As New clsDraw
    ''' <summary>
    ''' Stays False until session info has been parsed; it gates all per-tick work in
    ''' wrapper_TelemetryUpdated and is cleared by Cleanup and StartOrStop.
    ''' </summary>
    Private GotSession As Boolean = False
    Private PrevSessionState As SessionStates
    Private SessionState As SessionStates
    ''' <summary>
    ''' Works as a watchdog: each session-info event stops it and starts it again, so it only ticks
    ''' after 5 seconds with no session info.
    ''' </summary>
    Private WithEvents SessionTimer As New Timer
    ''' <summary>
    ''' The value -1 means no session seen yet, so the first session-info event always counts as a
    ''' new session.
    ''' </summary>
    Private CurrentSessionID As Integer = -1

#Region "Updater"
    Private WithEvents Updater As frmUpdater
    ''' <summary>
    ''' Used as the base name for the settings file and for the update file names.
    ''' </summary>
    Private ProgName As String = ExeRoot
    ''' <summary>
    ''' Set by Updater_InstallFile; when it is not empty, ExitProg launches it just before the
    ''' process ends.
    ''' </summary>
    Private RunOnExit As String = ""
#End Region

#Region "Enable telemetry"
    ''' <summary>
    ''' Stopping the timer first and starting it again only after setup succeeds restarts the
    ''' 5-second wait. If an exception skips the restart, the timer stays stopped.
    ''' </summary>
    Private Sub wrapper_SessionInfoUpdated(sender As Object, e As SdkWrapper.SessionInfoUpdatedEventArgs) Handles Wrapper.SessionInfoUpdated
        SessionTimer.Stop() 'reset the timer
        Try

            Dim NewSessionID As Integer = e.SessionInfo.GetValue("WeekendInfo:SessionID:")
            ' Example: CurrentSessionID = -1 and the new ID is 123 gives Cleanup, then 123 is
            ' stored. A later event that also has 123 skips this block and only refreshes the
            ' session.
            If NewSessionID <> CurrentSessionID Or CurrentSessionID = -1 Then
                Cleanup()
                CurrentSessionID = NewSessionID
                Try
                    ' Weekend info is rebuilt only when the session changes, and a parse failure
                    ' is swallowed so that setup still runs.
                    cWeekendInfo = New clsWeekendInfo
                    cWeekendInfo.ReadFromYaml(e.SessionInfo.RawYaml)
                Catch ex As Exception

                End Try
            End If
            ' Runs on every session-info event, new session or not, so session and driver data
            ' always follow the latest YAML.
            SetupSession(e.SessionInfo)

            SessionTimer.Start()

        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub
    ''' <summary>
    ''' Sets GotSession before parsing, so telemetry processing starts even if one of the parses
    ''' below throws. Always returns True.
    ''' </summary>
    Private Function SetupSession(SessionInfo As SessionInfo) As Boolean
        GotSession = True

        Try
            cSessionInfo.ReadFromYaml(SessionInfo.RawYaml)
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try

        ' Driver data is parsed from the same YAML, then ApplySessionInfo merges it in; failures
        ' here are not logged.
        Try
            cDriverInfo.ReadFromYaml(SessionInfo.RawYaml)
            cDriverInfo.ApplySessionInfo()
        Catch ex As Exception

        End Try

        If UseYamlForm Then cDraw.UpdateYAML()
        tssSessionStatus.Text = $"Session: {Format(Date.Now, "HH:mm:ss")}"
        Return True
    End Function

    ''' <summary>
    ''' Runs once per telemetry sample, at the rate set from UpdatesPerSecond in ReadSettings.
    ''' </summary>
    Private Sub wrapper_TelemetryUpdated(sender As Object, e As SdkWrapper.TelemetryUpdatedEventArgs) Handles Wrapper.TelemetryUpdated
        Try
            ' Adds 1/UpdatesPerSecond each tick, so the counter advances about one unit per
            ' second. Example: at 10 updates/s it grows by 0.1 per tick and wraps back to 1 once
            ' it passes 10.
            GapCounter += 1 / UpdatesPerSecond
            If GapCounter > 10 Then
                GapCounter = 1
            End If

        Catch
        End Try

        If GotSession Then
            ' Text typed in the debug box (hidden at load) overrides DebugCarNum on each tick.
            If txtCarDebug.TextLength > 0 Then
                DebugCarNum = txtCarDebug.Text
            End If
            Try
                Dim NewSessionNum As Integer = e.TelemetryInfo.SessionNum.GetValue()
                ' Only a change of session number calls SetCurrent, so a practice-to-race switch
                ' within the same session ID is handled here and not by a full Cleanup.
                If NewSessionNum <> cSessionInfo.CurrentSessionNum Then
                    Try
                        cSessionInfo.SetCurrent(NewSessionNum)
                    Catch ex As Exception

                    End Try
                End If
                tssTelemetryStatus.Text = $"Telemetry: {Format(Date.Now, "HH:mm:ss")}"
                SessionState = e.TelemetryInfo.SessionState.Value
                ' The telemetry snapshot is published globally before ApplyTelemetry and
                ' UpdateAll, which run next and come after it.
                cGlobals.Telem = e.TelemetryInfo
                ' A DisplayUnits value of 1 selects metric; any other value selects imperial.
                If cGlobals.Telem.DisplayUnits.Value = 1 Then
                    Metric = True
                Else
                    Metric = False
                End If
            Catch ex As Exception
                cLog.AddAction(ex, MethodBase.GetCurrentMethod)
            End Try

            Try
                cDriverInfo.ApplyTelemetry()
            Catch ex As Exception
                cLog.AddAction(ex, MethodBase.GetCurrentMethod)
            End Try

            Try
                cDraw.UpdateAll()
            Catch ex As Exception
                cLog.AddAction(ex, MethodBase.GetCurrentMethod)
            End Try


            ' Grid updates turn on once racing has gone past lap 1, or when the session time
            ' passes 145 seconds while still on lap 1 or earlier. Checkered or GetInCar turns them
            ' off, and any other state leaves the flag as it was.
            Try
                If SessionState = SessionStates.Racing Then
                    If e.TelemetryInfo.Lap.Value > 1 Then
                        EnableGridUpdates = True
                    Else
                        If e.TelemetryInfo.SessionTime.Value > 145 Then
                            EnableGridUpdates = True
                        End If
                    End If
                ElseIf SessionState = SessionStates.Checkered Or SessionState = SessionStates.GetInCar Then
                    EnableGridUpdates = False
                End If
            Catch
            End Try

        End If
    End Sub
#End Region

#Region "Start/Stop"
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A user close is cancelled and the form hidden before ExitProg ends the process; other
        ' close reasons go straight to ExitProg.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
            ExitProg()
        Else
            ExitProg()
        End If
    End Sub
    Private Sub QuitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuitToolStripMenuItem.Click
        ExitProg()
    End Sub
    ''' <summary>
    ''' Windows and settings are saved before the wrapper stops, and the pending update is launched
    ''' last, because End terminates the process at once.
    ''' </summary>
    Private Sub ExitProg()
        SessionTimer.Stop() 'reset the timer
        cDraw.SaveAndHide()
        cSettingsW.StoreWindowSettings("Main", Me)
        cSettings.SaveSettings(Settings_File)
        Wrapper.Stop()
        ' A downloaded update is started as yGrid ends.
        If RunOnExit <> "" Then cFile.RunFile(RunOnExit)
        End
    End Sub

    Private Sub ViewLogFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewLogFileToolStripMenuItem.Click
        Try
            Try
                cLog.WriteActionsToLog()
                cFile.RunFile(cLog.CurrentLogFilename)
            Catch ex As Exception
                LogAndShow(ex, MethodBase.GetCurrentMethod)
                MsgBox(cLog.EntireLog(vbNewLine))
            End Try
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub


    ''' <summary>
    ''' Raised by cDraw to restart the connection from scratch: stop, discard globals and drawings,
    ''' then start again. Errors are swallowed.
    ''' </summary>
    Private Sub cDraw_ResetConnection() Handles cDraw.ResetConnection
        Try
            If Wrapper.IsRunning Then Wrapper.Stop()
            SessionTimer.Stop() 'reset the timer
            cGlobals = New clsGlobals
            cDraw.Clear()
            Wrapper.Start()

        Catch

        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        Dim fAbout As New frmAbout
        fAbout.ChangeDonateToRegister("http://www.lorbeto.example/yGrid_Register.html", ExeRoot)
        fAbout.ShowDialog()
    End Sub


    Private Sub CheckForUpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdateToolStripMenuItem.Click
        CheckForUpdate()
    End Sub
    Private Sub CheckForDebugUpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForDebugUpdateToolStripMenuItem.Click
        CheckForUpdate(False, True)
    End Sub

    ''' <summary>
    ''' Builds the version and details links and the update file name, with a Beta suffix for the
    ''' debug channel, then passes them to the updater along with the running assembly version.
    ''' Results come back through the Updater_ events below.
    ''' </summary>
    Private Sub CheckForUpdate(Optional SuppressForm As Boolean = False, Optional Beta As Boolean = False)

        Dim cWww As New clsWww()
        Dim VersionLink As String = cWww.GenVersionLink(ProgName, Beta)
        Dim DetailsLink As String = cWww.GenDetailsLink(ProgName, Beta)
        Dim UpdName As String
        If Beta Then
            UpdName = ProgName & "BetaUpd.exe"
        Else
            UpdName = ProgName & "Upd.exe"
        End If


        Updater.CheckForUpdate(SuppressForm, VersionLink, DetailsLink, UpdName, DATAPATH, My.Application.Info.Version.ToString(), My.Application.Info.ProductName)

    End Sub
    Private Sub Updater_NewVersionAvailable(VersionString As String) Handles Updater.NewVersionAvailable
        tssStatus.Text = VersionString & " is available. Click here for details."
    End Sub
    Sub Updater_Finished() Handles Updater.Finished
        cLog.AddAction("Updater has finished.")
    End Sub
    Sub Updater_Status(Message As String) Handles Updater.Status
        tssStatus.Text = Message
    End Sub
    ''' <summary>
    ''' Only records the path; the install happens in ExitProg.
    ''' </summary>
    Public Sub Updater_InstallFile(SaveToFolder As String, UpdateFilename As String) Handles Updater.InstallFile
        RunOnExit = IO.Path.Combine(SaveToFolder, UpdateFilename)
    End Sub
    Private Sub tssStatus_Click(sender As Object, e As EventArgs) Handles tssStatus.Click
        CheckForUpdate()
    End Sub

    Private Sub MoreInfoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MoreInfoToolStripMenuItem.Click
        MsgBox("yGrid uses iRacingSDKWrapper by Alex Example and iRSDKSharp by Sam Sample")
    End Sub

    Private Sub SettingsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SettingsToolStripMenuItem.Click
        ' The wrapper is paused while the dialog is open. As a result, the IsRunning branch in
        ' ReadSettings is skipped, and window visibility is restored by ShowActive when
        ' StartOrStop runs again.
        Dim wasRunning As Boolean = Wrapper.IsRunning
        If Wrapper.IsRunning Then StartOrStop()
        Dim fsettings As New frmSettings
        If fsettings.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            cSettings.SaveSettings(Settings_File)
            ReadSettings()
        End If
        If wasRunning Then StartOrStop()
    End Sub

    Private Sub ReadSettings()
        ' Every value falls back to a default when the key is missing; UpdatesPerSec falls back to
        ' the current UpdatesPerSecond.
        cUIFont.UIFont = New System.Drawing.Font(Me.Font.Name, cSettings.sGet("AppFontSize", DefaultFontSize))
        UpdatesPerSecond = cSettings.sGet("UpdatesPerSec", UpdatesPerSecond)
        ' Must run after Wrapper has been replaced in Load, or the frequency would be set on the
        ' discarded instance.
        Wrapper.TelemetryUpdateFrequency = UpdatesPerSecond
        UseRelativeForm = cSettings.sGet("UseRelative", True)
        UsePlayerForm = cSettings.sGet("UseStatus", True)
        UseHazardForm = cSettings.sGet("UseHazards", True)
        UsePitSpeedForm = cSettings.sGet("UseSpeedWarning", True)
        UseDebugForm = cSettings.sGet("UseDebugForm", False)
        UseDebugForm = False
        UseEntriesForm = cSettings.sGet("UseEntries", True)
        UseTrackForm = cSettings.sGet("UseTrackForm", True)
        UseYamlForm = cSettings.sGet("UseYaml", False)
        UseYamlForm = False
        UseAlertsBar = cSettings.sGet("UseAlertsBar", True)
        UseTiming = cSettings.sGet("UseTiming", True)
        UseShiftLights = cSettings.sGet("UseShiftLights", True)


        cDraw.SetFont(cUIFont.UIFont)

        ' Overlay windows are shown or hidden only while connected to the wrapper; otherwise
        ' ShowActive decides when it next starts.
        If Wrapper.IsRunning Then
            If UseShiftLights Then
                cDraw.ShowShiftLights()
            Else
                cDraw.HideShiftLights()
            End If

            If UseRelativeForm Then
                cDraw.ShowRelative()
            Else
                cDraw.HideRelative()
            End If
            If UsePlayerForm Then
                cDraw.ShowPlayer()
            Else
                cDraw.HidePlayer()
            End If

            If UseEntriesForm Then
                cDraw.ShowEntries()
            Else
                cDraw.HideEntries()
            End If

            If UseTrackForm Then
                cDraw.ShowTrack()
            Else
                cDraw.HideTrack()
            End If

            If UseYamlForm Then
                cDraw.ShowYaml()
            Else
                cDraw.HideYaml()
            End If

            If UseDebugForm Then
                cDraw.ShowDebug()
            Else
                cDraw.HideDebug()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Toggles the wrapper and discards the shared globals in both directions, so no telemetry from
    ''' a previous run is kept.
    ''' </summary>
    Private Sub StartOrStop()
        cGlobals = New clsGlobals
        If Wrapper.IsRunning Then
            SessionTimer.Stop() 'reset the timer
            GotSession = False
            Wrapper.Stop()
            startButton.Text = "Start"
            cDraw.SaveAndHide()
        Else
            Wrapper.Start()
            startButton.Text = "Stop"
            cDraw.ShowActive()
        End If
        cLog.WriteActionsToLog()
        StatusChanged()
    End Sub
#End Region


    ''' <summary>
    ''' Only the connected-and-running case keeps current data; every other combination calls
    ''' Cleanup.
    ''' </summary>
    Private Sub StatusChanged()
        If Wrapper.IsConnected Then
            If Wrapper.IsRunning Then
                tssSessionStatus.Text = "Status: connected!"
            Else
                tssSessionStatus.Text = "Status: disconnected."
                Cleanup()
            End If
        Else
            If Wrapper.IsRunning Then

                tssSessionStatus.Text = "Status: disconnected, waiting for sim..."
                Cleanup()
            Else
                tssSessionStatus.Text = "Status: disconnected."
                Cleanup()
            End If
        End If
        cLog.WriteActionsToLog()
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblCarDebug.Visible = False
        txtCarDebug.Visible = False
        Try
            Console.WriteLine("Setting up base path")
            ' If the lookup throws, DATAPATH keeps its prior value and the settings and log paths
            ' below are built from that.
            DATAPATH = New clsFindSettingsFolder().FindSettingsFolder(ProgName & ".ini", False)
        Catch ex As Exception
        End Try
        Settings_File = IO.Path.Combine(DATAPATH, ProgName & ".ini")
        cSettings.LoadSettings(Settings_File)

        Console.WriteLine("Setting log file name")
        cLog.OverrideLogFilename(IO.Path.Combine(DATAPATH, "Log.txt"))
        cLog.AddAction("Startup", True)
        cLog.AddAction("Form Load", MethodBase.GetCurrentMethod)

        ' Recreated here so the event type and frequency below are set on a fresh instance before
        ' anything calls Start.
        Wrapper = New SdkWrapper
        ' The handlers write to form controls directly, so events are raised on the current (UI)
        ' thread.
        Wrapper.EventRaiseType = SdkWrapper.EventRaiseTypes.CurrentThread
        ' 5000 ms is the session-info watchdog period used by SessionTimer_Tick.
        SessionTimer.Interval = 5000

        ReadSettings()

        ' Created after settings are loaded, because it is given the settings file path;
        ' CheckForUpdate relies on this instance existing.
        Updater = New frmUpdater(Settings_File, False)

        cDraw.HideVisible()
        cDraw.showYellow()
        cDraw.ShowSpeedLimit()

        cSettingsW.ReadWindowSettings("Main", Me, False)
    End Sub

    Private Sub startButton_Click(sender As Object, e As EventArgs) Handles startButton.Click
        StartOrStop()
    End Sub

    ''' <summary>
    ''' Clearing GotSession makes telemetry ticks no-ops until the next session-info event runs
    ''' SetupSession.
    ''' </summary>
    Private Sub Cleanup() 'reset all the things
        Try
            SessionTimer.Stop() 'reset the timer
            tssTelemetryStatus.Text = ""
            cGlobals = New clsGlobals
            GotSession = False
            cDriverInfo.Clear()
            cDraw.Clear()
            cDraw.HideVisible()
        Catch ex As Exception
            cLog.AddAction(ex, MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub wrapper_Connected(sender As Object, e As EventArgs) Handles Wrapper.Connected
        StatusChanged()
    End Sub
    Private Sub wrapper_Disconnected(sender As Object, e As EventArgs) Handles Wrapper.Disconnected
        StatusChanged()
    End Sub
    ''' <summary>
    ''' Fires only after 5 seconds with no session info, and then asks the SDK to send it again.
    ''' </summary>
    Private Sub SessionTimer_Tick(sender As Object, e As EventArgs) Handles SessionTimer.Tick
        Try
            If Wrapper.IsRunning Then
                Wrapper.RequestSessionInfoUpdate()
            End If
        Catch

        End Try
    End Sub

    Private Sub StatusStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles StatusStrip1.ItemClicked

    End Sub
End Class
