Imports System.IO
Imports iRacingSdkWrapper
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.Globals

''' <summary>
''' yGrid's jobs, each through frmMain and clsDraw as the program joins them, fed by stubs/sim.
''' </summary>
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test and disposes it afterwards, so
    ''' CloseMain runs after each test and the next test opens its own main window.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseMain()
    End Sub

    <Fact>
    Public Sub StartLoadsSettingsStartsTheLogAndPlacesTheWindow()
        ' The ini text is key=value lines joined by vbLf; the font size 11 and the place 210,130
        ' given here are what the asserts below read back.
        Dim Main As frmMain = OpenMain(Ini:="AppFontSize=11" & vbLf & "MainWindowLeft=210" & vbLf & "MainWindowTop=130" & vbLf & "MainWindowWidth=450" & vbLf & "MainWindowHeight=260")

        ' The expected path is <XDG_CONFIG_HOME>/<ExeRoot>/<ExeRoot>.ini, so the settings file
        ' follows that environment variable rather than a fixed folder.
        Assert.Equal(Path.Combine(Environment.GetEnvironmentVariable("XDG_CONFIG_HOME"), ExeRoot, ExeRoot & ".ini"), Settings_File)
        Assert.Equal(11, cUIFont.UIFont.Size)
        ' The log is read straight from disk, so the Startup entry must already be written by the
        ' time OpenMain returns.
        Assert.Contains("Startup", File.ReadAllText(Path.Combine(DATAPATH, "Log.txt")))
        ' Only the location is checked here; the width and height given in the ini are not
        ' asserted.
        Assert.Equal(New Point(210, 130), Main.Location)
    End Sub

    <Fact>
    Public Sub StartConnectsAndOpensTheOverlaysAndStopHidesThemAndStoresTheirPlaces()
        Dim Main As frmMain = OpenMain()
        Dim Said As New List(Of String)
        ' Every status text is collected because the label passes through several values; the
        ' check below needs "connected!" to have appeared at some point, not to be the current
        ' text.
        AddHandler Main.tssSessionStatus.TextChanged, Sub() Said.Add(Main.tssSessionStatus.Text)
        ClickStart(Main)

        Assert.True(Pump(Function() Overlay(Of clsDrawRelative)(Main).Visible And Overlay(Of clsDrawEntries)(Main).Visible And Overlay(Of clsDrawPlayer)(Main).Visible And Overlay(Of clsDrawTrack)(Main).Visible))
        Assert.Contains("Status: connected!", Said)

        ' A second click on the same button stops the run; the checks after it are not polled, so
        ' hiding the overlays and stopping the wrapper must finish within the click.
        ClickStart(Main)
        Assert.False(Overlay(Of clsDrawRelative)(Main).Visible Or Overlay(Of clsDrawEntries)(Main).Visible)
        ' Stopping writes the overlay places into the settings, shown here by the Relative
        ' window's top key.
        Assert.True(cSettingsW.IsSettingPresent("RelativeWindowTop"))
        Assert.False(Part(Of SdkWrapper)(Main).IsRunning)
        Assert.Equal("Status: disconnected.", Main.tssSessionStatus.Text)
    End Sub

    <Fact>
    Public Sub ANewSessionIdClearsTheOldSessionsDrivers()
        ' A copy of the sim folder is used because its session file is rewritten below.
        Dim Sim As String = CopyOfSim()
        Dim SessionFile As String = Path.Combine(Sim, "session.yaml")
        Dim Yaml As String = File.ReadAllText(SessionFile)
        StartMain(Sim)
        Assert.True(Pump(Function() cDriverInfo.Any(Function(D) D.UserName = "Finn Back")))

        ' The text is cut at the entry for car index 6, dropping that entry and every line after
        ' it, which takes Finn Back out; this needs " - CarIdx: 6" to be present, as IndexOf gives
        ' -1 otherwise and Substring throws.
        Dim WithoutFinn As String = Yaml.Substring(0, Yaml.IndexOf(" - CarIdx: 6")) & vbLf
        File.WriteAllText(SessionFile, WithoutFinn)
        ' Waits until the cut text has been read, with a non-empty length so an empty read does
        ' not pass.
        Assert.True(Pump(Function() Not cSessionInfo.RawYaml.Contains("Finn Back") And cSessionInfo.RawYaml.Length > 0))
        ' With the same SessionID the driver already seen is kept, so drivers gather across reads
        ' of one session.
        Assert.Contains(cDriverInfo, Function(D) D.UserName = "Finn Back")

        ' Only the id changes, 5001 to 5002; the driver list is then built anew, so Finn Back goes
        ' while Alex Driver, still in the text, stays.
        File.WriteAllText(SessionFile, WithoutFinn.Replace("SessionID: 5001", "SessionID: 5002"))
        Assert.True(Pump(Function() Not cDriverInfo.Any(Function(D) D.UserName = "Finn Back") And cDriverInfo.Any(Function(D) D.UserName = "Alex Driver")))
    End Sub

    <Fact>
    Public Sub RelativeShowsTheNearestCarsByDistanceAroundThePlayer()
        Dim Main As frmMain = StartMain()
        Dim Relative As clsDrawRelative = Overlay(Of clsDrawRelative)(Main)
        ' The wait needs six rows and a first-row speed other than "0 kmh", so telemetry has moved
        ' past its first reading.
        Assert.True(Pump(Function() Relative.List1.Count = 6 AndAlso Relative.List1.Row(0).Cells(5).Text <> "0 kmh"))

        ' Single also proves that exactly one row carries the highlight background.
        Dim PlayerRow As clsRow = Relative.List1.Single(Function(R) R.BG = clr_GridHightlightBG)
        Assert.Equal("Alex Driver", PlayerRow.Cells(2).Text)
        Assert.Equal(3, PlayerRow.Index)
        ' Val reads the leading number and stops at the unit, so "12m" gives 12 and "-5m" gives
        ' -5.
        Dim Distances As Double() = Column(Relative.List1, 4).Select(Function(D) Val(D)).ToArray
        ' The column must run from the largest distance to the smallest, e.g. 30, 12, -5.
        Assert.Equal(Distances.OrderByDescending(Function(D) D), Distances)
        Dim Ben As String() = Texts(Relative.List1.Single(Function(R) R.Cells(2).Text = "Ben Fast"))
        Assert.Equal({"#3", "3.4k", "A4", "Running"}, {Ben(1), Ben(6), Ben(7), Ben(8)})
        ' Cell 9 starts with the lap time followed by a bracketed difference that begins "-0.".
        Assert.StartsWith("1:18.100 (-0.", Ben(9))
        Assert.EndsWith("m", Ben(4))

        ' A car at -1 goes last and leaves the others in order.
        Dim Cars As clsDriver() = {10, -1, 50}.Select(Function(D) New clsDriver With {.DistanceFromPlayerMorY = D}).ToArray
        ' Array.Sort is not stable, but the three values are distinct, so the expected order is
        ' fixed.
        Array.Sort(Cars, New DriverComparer.clsDistFromPlayerComparer)
        Assert.Equal({50.0F, 10.0F, -1.0F}, Cars.Select(Function(D) D.DistanceFromPlayerMorY))
    End Sub

    <Fact>
    Public Sub SessionTextGivesResultsQualifyingPlacesAndDriversByUserId()
        Dim Info As New clsSessionInfo
        ' The YAML is indented one space per level and holds one Lone Qualify session with car
        ' index 4 in position 1.
        Info.ReadFromYaml("SessionInfo:
 Sessions:
 - SessionNum: 0
   SessionType: Lone Qualify
   ResultsPositions:
   - Position: 1
     CarIdx: 4
   ResultsFastestLap:
   - CarIdx: 4
     FastestTime: 80.1000
   ResultsAverageLapTime: 81.2000
   ResultsOfficial: 1
")
        ' Car index 4 maps to position 1 taken from ResultsPositions.
        Assert.Equal(1, Info.QualySession.QualiPositionByCarIDX(4))
        ' The values come back as the text written in the YAML, e.g. "80.1000" with its trailing
        ' zeros.
        Assert.Equal({"80.1000", "81.2000", "1"}, {Info.QualySession.FastestLaptime, Info.QualySession.ResultsAverageLapTime, Info.QualySession.ResultsOfficial})

        Dim Drivers As New clsDriverInfo
        ' The shared stub session file is parsed directly, with no running program.
        Drivers.ReadFromYaml(File.ReadAllText(Path.Combine(RepoRoot, "stubs", "sim", "session.yaml")))
        Assert.Equal("Ben Fast", Drivers.DriverByUserID(1002).UserName)
    End Sub

    <Fact>
    Public Sub EntriesListsEveryCompetitorInRaceOrderWithClassColoursAndLapTimes()
        Dim Main As frmMain = StartMain()
        Dim Entries As clsDrawEntries = Overlay(Of clsDrawEntries)(Main)
        ' The wait needs the ninth cell of the first row to show "1:17.5", so lap times have been
        ' filled in before the checks.
        Assert.True(Pump(Function() Entries.List1.Count = 6 AndAlso Entries.List1.Row(0).Cells(8).Text = "1:17.5"))

        Assert.Equal({"1", "2", "3", "4", "5", "6"}, Column(Entries.List1, 0))
        Dim Ben As clsRow = Entries.List1.Row(0)
        ' Skip(1).Take(6) picks cells 1 to 6; here the number is written "# 3" with a space,
        ' unlike "#3" in the Relative overlay.
        Assert.Equal({"# 3", "Ben Fast", "3.4k", "A 4.10", "Running", "1:17.900 [2]"}, Texts(Ben).Skip(1).Take(6))
        ' ToArgb compares only the channels, since Color equality also weighs whether a colour is
        ' named.
        Assert.Equal(Color.FromArgb(&HFF, &HDA, &H59).ToArgb, Ben.Cells(1).BG.ToArgb)
        Assert.Equal("1:17.5", Ben.Cells(8).Text)
        Assert.Equal("1:20.5", Entries.List1.Single(Function(R) R.Cells(2).Text = "Eve Steady").Cells(8).Text)
        ' For the player the whole row takes the background colour, not a single cell.
        Assert.Equal(clr_PlayerDriverListBG, Entries.List1.Single(Function(R) R.Cells(2).Text = "Alex Driver").BG)
    End Sub

    <Fact>
    Public Sub PlayerShowsSpeedFuelLapsLeftAndIncidents()
        Dim Main As frmMain = StartMain()
        Dim Player As clsDrawPlayer = Overlay(Of clsDrawPlayer)(Main)
        ' The wait ends when the fifth cell ends in " laps", so the derived laps-left value has
        ' been worked out.
        Assert.True(Pump(Function() Player.List1.Count = 1 AndAlso Player.List1.Row(0).Cells(4).Text.EndsWith(" laps")))

        Dim Cells As String() = Texts(Player.List1.Row(0))
        Assert.Equal("162", Cells(0))
        ' Cells 1 and 2 are pinned only by their whole part and the trailing "L", leaving the
        ' decimals free to vary.
        Assert.Matches("^19\.\d+L$", Cells(1))
        Assert.Matches("^0\.\d+L$", Cells(2))
        ' Skip(5) leaves cells 5 and 6, "9 laps" and "2"; cells 3 and 4 are not checked here
        ' beyond the wait on cell 4.
        Assert.Equal({"9 laps", "2"}, Cells.Skip(5))
    End Sub

    <Fact>
    Public Sub EventDetailsShowTheTrackSessionAndConditions()
        Dim Main As frmMain = StartMain()
        Dim Track As clsDrawTrack = Overlay(Of clsDrawTrack)(Main)
        Assert.True(Pump(Function() Track.List1.Count = 2))

        Assert.Equal({"Lorbeto ring (Nowhere)", "2km", "Turns: 9", "Temp: 31.2", "Wind: 11.27 km/h"}, Texts(Track.List1.Row(0)))
        Dim Second As String() = Texts(Track.List1.Row(1))
        Assert.Equal({"Session: Race", "SOF: 1867"}, Second.Take(2))
        ' The pattern allows any time from "Left: 20:00" to "Left: 29:59".
        Assert.Matches("^Left: 2\d:\d\d$", Second(2))
        ' The local time depends on the clock, so only the prefix is checked.
        Assert.StartsWith("Local Time: ", Second(3))
        Assert.Equal("Pace Lap: Y", Second(4))
    End Sub

    <Fact>
    Public Sub AlertsBarListsCarsByDistanceWithOffTrackAndProximityHighlights()
        Dim Main As frmMain = StartMain()
        Dim Alerts As clsDrawAlerts = Overlay(Of clsDrawAlerts)(Main)
        ' The two highlights are awaited separately because each may show at a different moment;
        ' the off-track colour lands on the number cell, the proximity colour on the distance
        ' cell.
        Assert.True(Pump(Function() Alerts.List1.Any(Function(R) R.Cells(0).Text = "# 21" And R.Cells(0).BG = clr_OffTrack)))
        Assert.True(Pump(Function() Alerts.List1.Any(Function(R) R.Cells(0).Text = "# 44" And R.Cells(1).BG = clr_ProxBG)))

        Assert.Equal(6, Alerts.List1.Count)
        ' CDbl throws on text with a unit, so this column must hold bare numbers, unlike the "m"
        ' values in the Relative overlay.
        Dim Distances As Double() = Column(Alerts.List1, 1).Select(Function(D) CDbl(D)).ToArray
        Assert.Equal(Distances.OrderByDescending(Function(D) D), Distances)
    End Sub

    <Fact>
    Public Sub TimingShowsTheCarsAroundThePlayerInRaceOrder()
        Dim Main As frmMain = StartMain()
        Dim Timing As clsDrawTiming = Overlay(Of clsDrawTiming)(Main)
        ' Five of the six cars are shown, and the overlay must be visible as well.
        Assert.True(Pump(Function() Timing.Visible AndAlso Timing.List1.Count = 5))

        Assert.Equal({"1", "2", "3", "4", "5"}, Column(Timing.List1, 0))
        ' Column 1 holds initials, e.g. Ben Fast gives "BF" and Alex Driver gives "AD".
        Assert.Equal({"BF", "DO", "AD", "ES", "CS"}, Column(Timing.List1, 1))
        ' The player's row is the middle of five, with position 3, initials and two empty cells.
        Assert.Equal({"3", "AD", "", ""}, Texts(Timing.List1.Row(2)))
        Assert.StartsWith("-0.", Timing.List1.Row(0).Cells(3).Text)
    End Sub

    <Fact>
    Public Sub TimingStaysHiddenOutsideRaceSessions()
        Dim Sim As String = CopyOfSim()
        Dim Telemetry As String = Path.Combine(Sim, "telemetry.txt")
        ' Changing SessionNum=1 to 0 in the copied telemetry points the sim at session 0, which
        ' the next wait expects to read as practice.
        File.WriteAllText(Telemetry, File.ReadAllText(Telemetry).Replace("SessionNum=1", "SessionNum=0"))
        Dim Main As frmMain = StartMain(Sim)

        Assert.True(Pump(Function() Overlay(Of clsDrawRelative)(Main).Visible And cSessionInfo.CurrentSession.Type = SessionType.Practice))
        ' The condition is never true, so this call only lets the program run on before the check,
        ' and its result is ignored.
        Pump(Function() False, 1)
        Assert.False(Overlay(Of clsDrawTiming)(Main).Visible)
    End Sub

    <Fact>
    Public Sub ShiftLightsFollowThePlayersShiftPointsAndBlinkPastTheBlinkPoint()
        Dim Main As frmMain = StartMain()
        Dim Lights As clsDrawShiftLights = Overlay(Of clsDrawShiftLights)(Main)
        ' The colours are read again on each call, so the function can be polled.
        Dim Colours As Func(Of Color()) = Function() Lights.List1.Row(0).Cells.Select(Function(C) C.FG).ToArray
        Dim Grey As Color = Color.DarkSlateGray

        ' First all lights are expected to show the blink colour, checked for every light on the
        ' next line.
        Assert.True(Pump(Function() Lights.List1.Count = 1 AndAlso Colours()(0) = clr_ShifterBlink))
        Assert.All(Colours(), Sub(C) Assert.Equal(clr_ShifterBlink, C))
        ' The wait ends once the RPM reads 5000 and the first light has left the blink colour.
        Assert.True(Pump(Function() cGlobals.Telem.RPM.Value = 5000 And Colours()(0) <> clr_ShifterBlink))
        ' At 5000 RPM only the outer two of the ten lights are green and the eight between are
        ' grey.
        Assert.Equal({clr_ShifterGreen, Grey, Grey, Grey, Grey, Grey, Grey, Grey, Grey, clr_ShifterGreen}, Colours())
    End Sub

    <Fact>
    Public Sub HazardWarningShowsASlowCarAheadWithItsDistanceAndSpeed()
        Dim Main As frmMain = StartMain()
        Dim Warning As frmWarning = Overlay(Of frmWarning)(Main)
        ' Val reads the leading number of "NN km/h", so the wait ends once a speed above zero
        ' shows.
        Assert.True(Pump(Function() Warning.Visible AndAlso Val(Warning.lblTheirSpeed.Text) > 0))

        Dim Distance As Double = Val(Warning.lblDistance.Text)
        Assert.InRange(Distance, 1, 999)
        Assert.EndsWith("m", Warning.lblDistance.Text)
        Assert.InRange(Val(Warning.lblTheirSpeed.Text), 1, 44)
        Assert.EndsWith(" km/h", Warning.lblTheirSpeed.Text)
        ' Over a whole loop of the race, hidden and shown again, it keeps its designed size.
        Assert.False(Pump(Function() Warning.Size <> New Size(175, 218) OrElse Warning.lblTheirSpeed.Height <> 33, 7))
    End Sub

    <Fact>
    Public Sub PitSpeedWarningShowsTheLimitAndThePlayersSpeed()
        Dim Main As frmMain = StartMain()
        ' The speed form is taken from inside the pit speed overlay, which holds it.
        Dim Speed As frmSpeedLimit = Part(Of frmSpeedLimit)(Overlay(Of clsDrawPitSpeed)(Main))
        ' Above the 60 limit the speed shows red and at or below it black, e.g. 65 gives red and
        ' 55 gives black; 60 itself counts as black.
        Assert.True(Pump(Function() Speed.Visible AndAlso Val(Speed.lblSpeed.Text) > 60))

        Assert.Equal("60 km/h", Speed.lblLimit.Text)
        Assert.Equal(Color.Red, Speed.lblSpeed.BackColor)
        Assert.True(Pump(Function() Speed.Visible AndAlso Val(Speed.lblSpeed.Text) <= 60))
        Assert.Equal(Color.Black, Speed.lblSpeed.BackColor)
    End Sub

    <Fact>
    Public Sub SettingsAreSavedToTheIniAndAppliedOnOkOnly()
        Dim Main As frmMain = OpenMain()
        ' WhenShown runs the first action to open the dialog and the second on the dialog once
        ' shown; closing without OK drops the unticked box, so UseRelativeForm stays True.
        WhenShown(Of frmSettings)(Sub() Main.SettingsToolStripMenuItem.PerformClick(),
                                  Sub(Dialog)
                                      Dialog.chkUse(0).Checked = False
                                      Dialog.Close()
                                  End Sub)
        Assert.True(UseRelativeForm)

        WhenShown(Of frmSettings)(Sub() Main.SettingsToolStripMenuItem.PerformClick(),
                                  Sub(Dialog)
                                      ' This time OK is clicked, so both the font size 12 and the
                                      ' unticked box are saved and applied.
                                      Dialog.numFontSize.Value = 12
                                      Dialog.chkUse(0).Checked = False
                                      Dialog.btnOK.PerformClick()
                                  End Sub)

        ' The raw lines are read so the exact "key=value" text can be matched.
        Dim Ini As String() = File.ReadAllLines(Settings_File)
        Assert.Contains("UseRelative=False", Ini)
        Assert.Contains("AppFontSize=12", Ini)
        Assert.False(UseRelativeForm)
        Assert.Equal(12, cUIFont.UIFont.Size)
        Assert.Equal(12, Part(Of Font)(Overlay(Of clsDrawRelative)(Main).List1).Size)
        ' The shift lights list uses twice the application font, so 12 gives 24, while the
        ' Relative list uses the font size as is.
        Assert.Equal(24, Part(Of Font)(Overlay(Of clsDrawShiftLights)(Main).List1).Size)
    End Sub

    <Fact>
    Public Sub ViewLogFileOpensTheWrittenLog()
        ' The folder is put first on PATH with ":" as the separator, so a program looked up by
        ' name is found there first; the test then reads a file named "opened" from it.
        Dim FakeOpener As String = FakeOpenerFolder()
        Dim OldPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", FakeOpener & ":" & OldPath)
        Try
            Dim Main As frmMain = OpenMain()
            Main.ViewLogFileToolStripMenuItem.PerformClick()

            Assert.True(Pump(Function() File.Exists(Path.Combine(FakeOpener, "opened"))))
            Dim Opened As String = File.ReadAllText(Path.Combine(FakeOpener, "opened")).Trim
            Assert.Equal(Path.Combine(DATAPATH, "Log.txt"), Opened)
            Assert.Contains("Form Load", File.ReadAllText(Opened))
        Finally
            ' PATH is process-wide, so it is put back even when an assert fails, keeping other
            ' tests unaffected.
            Environment.SetEnvironmentVariable("PATH", OldPath)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateChecksFindANewerReleaseAndNoNewerDebugVersion()
        ' A GUID in "N" format, 32 hex digits without dashes, gives a folder no other run shares.
        Dim SiteFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
        ' The release version 999.0 is above any installed one and the beta 0.1 below it, so the
        ' release check finds a newer version and the debug check finds none.
        File.WriteAllText(Path.Combine(SiteFolder, ExeRoot & "Version.txt"), "999.0")
        File.WriteAllText(Path.Combine(SiteFolder, ExeRoot & "Details.txt"), "Everything new")
        File.WriteAllText(Path.Combine(SiteFolder, ExeRoot & "BetaVersion.txt"), "0.1")
        Using Site As New StaticServer(SiteFolder)
            Dim Main As frmMain = OpenMain()
            ' The site is set after the window opens and before the click, so the check uses the
            ' address at click time.
            cSettings.sSet("UpdateSite", Site.Address)

            Main.CheckForUpdateToolStripMenuItem.PerformClick()
            Assert.Equal("999.0 is available. Click here for details.", Main.tssStatus.Text)
            Main.CheckForDebugUpdateToolStripMenuItem.PerformClick()
            Assert.EndsWith(" is up to date.", Main.tssStatus.Text)
            ' Clicking the status label brings back the release message, so the newer release
            ' found earlier is kept through the debug check.
            Main.tssStatus.PerformClick()
            Assert.Equal("999.0 is available. Click here for details.", Main.tssStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AboutBoxesShowTheRegisterLinkAndTheIncludedSdks()
        Dim Main As frmMain = OpenMain()
        Dim Link As LinkLabel = Nothing
        WhenShown(Of LibLorbetoWin.frmAbout)(Sub() Main.AboutToolStripMenuItem.PerformClick(),
                                             Sub(About)
                                                 ' Single also requires exactly one LinkLabel on the
                                                 ' About box.
                                                 Link = About.Controls.OfType(Of LinkLabel).Single
                                                 About.Close()
                                             End Sub)
        Assert.Equal("Register " & ExeRoot, Link.Text)
        Assert.Equal("http://www.lorbeto.example/yGrid_Register.html", Link.Links(0).LinkData)

        Dim Message As String = Nothing
        WhenShown(Of Form)(Sub() Main.MoreInfoToolStripMenuItem.PerformClick(),
                           Sub(Box)
                               ' The box's text is not read from a control; every non-public
                               ' instance String field of the form is read by reflection and
                               ' joined with "|", so the search below finds the text in whichever
                               ' field holds it.
                               Message = String.Join("|", Box.GetType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Where(Function(F) F.FieldType Is GetType(String)).Select(Function(F) F.GetValue(Box)))
                               Box.Close()
                           End Sub)
        Assert.Contains("iRacingSDKWrapper", Message)
    End Sub

End Class

''' <summary>
''' The jobs that end yGrid's process, run as a user runs them.
''' </summary>
Public Class UserJobTests

    <Fact>
    Public Sub QuitSavesPlacesAndSettingsAndEnds()
        Dim FakeOpener As String = FakeOpenerFolder()
        Dim OldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Both resources are disposed when the block ends, in reverse order.
        Using User As New UserSession, Site As New StaticServer(Path.Combine(RepoRoot, "stubs", "update-server"))
            ' PATH is changed only around the start, since the started process takes its
            ' environment when it starts; it is restored at once for the rest of the test.
            Environment.SetEnvironmentVariable("PATH", FakeOpener & ":" & OldPath)
            User.StartYGrid("UpdateSite=" & Site.Address)
            Environment.SetEnvironmentVariable("PATH", OldPath)
            User.WaitForWindow("Relative")
            ' Tools > Check for Update, then Download (with the window moved clear of the overlays).
            UserSession.XDo($"mousemove --window {User.MainWindow} 102 12 click 1 sleep 0.7 mousemove --window {User.MainWindow} 120 40 click 1")
            ' The window title carries the version 1.1.0 served by the stub update server.
            Dim Updater As String = User.WaitForWindow("yGrid 1.1.0")
            ' The updater is moved to 800,600 first, then clicked at 358,236 within it.
            UserSession.XDo($"windowmove {Updater} 800 600 sleep 0.5 mousemove --window {Updater} 358 236 click 1")
            Dim UpdaterFile As String = Path.Combine(User.Home, "yGrid", "yGridUpd.exe")
            ' The download is complete once the updater file exists in the yGrid folder under the
            ' user's home.
            Assert.True(Pump(Function() File.Exists(UpdaterFile)))

            Assert.True(User.Quit())
            ' The downloaded updater is started as yGrid ends.
            Assert.Equal(UpdaterFile, File.ReadAllText(Path.Combine(FakeOpener, "opened")).Trim)
            Dim Ini As String() = File.ReadAllLines(User.IniFile)
            ' Places of the main, Relative and Player windows are all expected in the ini after
            ' quitting.
            Assert.Contains(Ini, Function(Line) Line.StartsWith("MainWindowTop="))
            Assert.Contains(Ini, Function(Line) Line.StartsWith("RelativeWindowTop="))
            Assert.Contains(Ini, Function(Line) Line.StartsWith("PlayerWindowLeft="))
        End Using
    End Sub

    <Fact>
    Public Sub ADraggedOverlayComesBackWhereItWasLeft()
        Using User As New UserSession
            ' The Player window starts at 300,400.
            User.StartYGrid("PlayerWindowLeft=300" & vbLf & "PlayerWindowTop=400")
            Dim Player As String = User.WaitForWindow("Player")
            Dim Before As Rectangle = User.SettledPlace(Player)
            Assert.Equal(New Point(300, 400), Before.Location)

            ' The drag starts at 30,8 in the window and moves 40,40 then 60,80, 100,120 in all, so
            ' 300,400 becomes 400,520.
            UserSession.XDo($"windowraise {Player} mousemove --window {Player} 30 8 mousedown 1 sleep 0.3 mousemove_relative 40 40 sleep 0.3 mousemove_relative 60 80 sleep 0.5 mouseup 1")
            ' One second is given for the window to settle before its place is read.
            Threading.Thread.Sleep(1000)
            Dim Moved As Point = User.Place(Player).Location
            Assert.Equal(New Point(Before.X + 100, Before.Y + 120), Moved)
            Assert.True(User.Quit())

            ' The restart gives no ini text, so the place can only come from what the quit saved.
            User.StartYGrid()
            Player = User.WaitForWindow("Player")
            Assert.Equal(Moved, User.SettledPlace(Player).Location)
            User.Quit()
        End Using
    End Sub

End Class
