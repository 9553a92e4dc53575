Imports System.IO
Imports System.Reflection
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.Globals

' Forms and the wrapper's timer live on the test's thread and share the program's globals, so the
' tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Helpers

    Public ReadOnly RepoRoot As String = FindRepoRoot(AppDomain.CurrentDomain.BaseDirectory)

    Private Function FindRepoRoot(Folder As String) As String
        Do Until File.Exists(Path.Combine(Folder, "yGrid.sln"))
            Folder = Path.GetDirectoryName(Folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Folder
    End Function

    ''' <summary>
    ''' Runs the message loop until Condition holds or Seconds have passed; answers Condition.
    ''' </summary>
    Public Function Pump(Condition As Func(Of Boolean), Optional Seconds As Double = 20) As Boolean
        Dim Deadline As DateTime = Now.AddSeconds(Seconds)
        Do
            Application.DoEvents()
            If Condition() Then Return True
            Threading.Thread.Sleep(20)
        Loop While Now < Deadline
        Return Condition()
    End Function

    ''' <summary>
    ''' A new, empty home for the program's data folder (XDG_CONFIG_HOME under Mono), holding only
    ''' the ini given; answers the data folder.
    ''' </summary>
    Public Function NewDataFolder(Ini As String, Optional Program As String = Nothing) As String
        Dim Home As String = Path.Combine(Path.GetTempPath, "ygrid-tests-" & Guid.NewGuid.ToString("N"))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Home)
        Dim DataFolder As String = Path.Combine(Home, If(Program, ExeRoot))
        Directory.CreateDirectory(DataFolder)
        File.WriteAllText(Path.Combine(DataFolder, If(Program, ExeRoot) & ".ini"), Ini)
        Return DataFolder
    End Function

    ''' <summary>
    ''' A folder holding a fake xdg-open that writes the path it is given to "opened" beside it.
    ''' </summary>
    Public Function FakeOpenerFolder() As String
        Dim FakeOpener As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
        File.WriteAllText(Path.Combine(FakeOpener, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & FakeOpener & "/opened""" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(FakeOpener, "xdg-open") & """").WaitForExit()
        Return FakeOpener
    End Function

    ''' <summary>
    ''' A copy of stubs/sim that a test may change.
    ''' </summary>
    Public Function CopyOfSim() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath, "ygrid-sim-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Folder)
        For Each SimFile As String In Directory.GetFiles(Path.Combine(RepoRoot, "stubs", "sim"))
            File.Copy(SimFile, Path.Combine(Folder, Path.GetFileName(SimFile)))
        Next
        Return Folder
    End Function

    ''' <summary>
    ''' Opens yGrid's main window over the simulator's stand-in. The stand-in plays its frames five
    ''' times as fast as yGrid reckons them (two a second), so that a test waits less.
    ''' </summary>
    Public Function OpenMain(Optional Sim As String = Nothing, Optional Ini As String = "") As frmMain
        Environment.SetEnvironmentVariable("IRSDK_STANDIN_DIR", If(Sim, Path.Combine(RepoRoot, "stubs", "sim")))
        NewDataFolder(Ini)
        OpenedMain = New frmMain
        OpenedMain.Show()
        Application.DoEvents()
        Part(Of iRacingSdkWrapper.SdkWrapper)(OpenedMain).TelemetryUpdateFrequency = 10
        Return OpenedMain
    End Function

    Private OpenedMain As frmMain

    ''' <summary>
    ''' Stops the last main window's connection and timers and closes its windows without quitting
    ''' (yGrid's own Quit ends the process).
    ''' </summary>
    Public Sub CloseMain()
        If OpenedMain Is Nothing Then Exit Sub
        Part(Of iRacingSdkWrapper.SdkWrapper)(OpenedMain).Stop()
        Part(Of Timer)(OpenedMain).Stop()
        For Each Shown As Form In Application.OpenForms.Cast(Of Form).ToList
            Shown.Dispose()
        Next
        ' Sends the windows' removal to the screen now, before a later test looks at it.
        Application.DoEvents()
        OpenedMain = Nothing
    End Sub

    Public Sub ClickStart(Main As frmMain)
        CType(Main.Controls("startButton"), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Opens the main window and presses Start.
    ''' </summary>
    Public Function StartMain(Optional Sim As String = Nothing) As frmMain
        Dim Main As frmMain = OpenMain(Sim)
        ClickStart(Main)
        Return Main
    End Function

    ''' <summary>
    ''' The part of type T that Owner keeps in a field, such as frmMain's clsDraw or its overlays.
    ''' </summary>
    Public Function Part(Of T)(Owner As Object) As T
        Return Owner.GetType.GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).First(Function(F) GetType(T).IsAssignableFrom(F.FieldType)).GetValue(Owner)
    End Function

    Public Function Overlay(Of T)(Main As frmMain) As T
        Return Part(Of T)(Part(Of clsDraw)(Main))
    End Function

    Public Function Texts(Row As clsRow) As String()
        Return Row.Cells.Select(Function(Cell) Cell.Text).ToArray
    End Function

    Public Function Column(List As ListControl, Index As Integer) As String()
        Return List.Select(Function(Row) Row.Cells(Index).Text).ToArray
    End Function

    ''' <summary>
    ''' Runs Action, which opens a modal dialog; Handler gets the first visible form of type T to
    ''' read and close it.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(Action As Action, Handler As Action(Of T))
        Dim Watch As New Timer With {.Interval = 100}
        AddHandler Watch.Tick, Sub()
                                   Dim Shown As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(F) F.Visible And F.Modal)
                                   If Shown Is Nothing Then Exit Sub
                                   Watch.Stop()
                                   Handler(Shown)
                               End Sub
        Watch.Start()
        Action()
        Watch.Stop()
    End Sub

    ''' <summary>
    ''' A plain static server for a folder on 127.0.0.1 (python3's http.server), stopped on Dispose.
    ''' </summary>
    Public Class StaticServer
        Implements IDisposable

        Public ReadOnly Address As String
        Private ReadOnly Server As Process

        Public Sub New(Folder As String)
            Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            Listener.Start()
            Dim Port As Integer = CType(Listener.LocalEndpoint, Net.IPEndPoint).Port
            Listener.Stop()
            Server = Process.Start(New ProcessStartInfo("python3", $"-m http.server --bind 127.0.0.1 {Port} --directory ""{Folder}""") With {.UseShellExecute = False, .RedirectStandardError = True})
            Address = $"http://127.0.0.1:{Port}/"
            Pump(Function()
                     Try
                         Using Client As New Net.Sockets.TcpClient("127.0.0.1", Port)
                             Return True
                         End Using
                     Catch
                         Return False
                     End Try
                 End Function, 10)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Server.Kill()
        End Sub
    End Class

End Module

''' <summary>
''' yGrid.exe run under Mono as a user runs it, over stubs/sim, and driven with xdotool; ended on
''' Dispose if it still runs.
''' </summary>
Public Class UserSession
    Implements IDisposable

    Public ReadOnly Home As String = Path.Combine(Path.GetTempPath, "ygrid-user-" & Guid.NewGuid.ToString("N"))
    Public App As Process
    Public MainWindow As String
    Private Known As String() = {}

    Public ReadOnly Property IniFile As String
        Get
            Return Path.Combine(Home, "yGrid", "yGrid.ini")
        End Get
    End Property

    Public Shared Function XDo(Args As String) As String
        Dim Tool As Process = Process.Start(New ProcessStartInfo("timeout", "20 xdotool " & Args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim Output As String = Tool.StandardOutput.ReadToEnd
        Tool.WaitForExit()
        Return Output.Trim
    End Function

    ''' <summary>
    ''' Starts yGrid and presses its Start button (the middle of the main window).
    ''' </summary>
    Public Sub StartYGrid(Optional Ini As String = Nothing)
        If Ini IsNot Nothing Then
            Directory.CreateDirectory(Path.GetDirectoryName(IniFile))
            File.WriteAllText(IniFile, Ini)
        End If
        Dim Info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "yGrid.exe") & """") With {.UseShellExecute = False}
        Info.EnvironmentVariables("XDG_CONFIG_HOME") = Home
        Info.EnvironmentVariables("IRSDK_STANDIN_DIR") = Path.Combine(RepoRoot, "stubs", "sim")
        Known = XDo("search --name .").Split(ControlChars.Lf)
        App = Process.Start(Info)
        MainWindow = WaitForWindow("yGrid by Lorbeto Software")
        Threading.Thread.Sleep(1000)
        Dim Size As Rectangle = Place(MainWindow)
        XDo($"mousemove --window {MainWindow} {Size.Width * 49 \ 100} {Size.Height * 48 \ 100} click 1")
    End Sub

    ''' <summary>
    ''' The first shown window of this start with the title. Mono sets no _NET_WM_PID, so windows
    ''' are told apart from those of other programs by leaving out the ones that stood before it.
    ''' </summary>
    Public Function WaitForWindow(Title As String) As String
        Dim Deadline As DateTime = Now.AddSeconds(20)
        Do
            Dim Found As String = XDo($"search --onlyvisible --name ""^{Title}$""").Split(ControlChars.Lf).Except(Known).FirstOrDefault(Function(Window) Window <> "")
            If Found IsNot Nothing OrElse Now > Deadline Then Return Found
            Threading.Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>
    ''' The window's place once it has stayed the same for a second (Mono places a new window after
    ''' mapping it).
    ''' </summary>
    Public Function SettledPlace(Window As String) As Rectangle
        Dim Last As Rectangle = Place(Window)
        Do
            Threading.Thread.Sleep(1000)
            Dim Now As Rectangle = Place(Window)
            If Now = Last Then Return Now
            Last = Now
        Loop
    End Function

    Public Function Place(Window As String) As Rectangle
        Dim Values As Dictionary(Of String, Integer) = XDo("getwindowgeometry --shell " & Window).Split(ControlChars.Lf).Select(Function(Line) Line.Split("="c)).ToDictionary(Function(Pair) Pair(0), Function(Pair) CInt(Pair(1)))
        Return New Rectangle(Values("X"), Values("Y"), Values("WIDTH"), Values("HEIGHT"))
    End Function

    ''' <summary>
    ''' File > Quit, and waits for yGrid to end.
    ''' </summary>
    Public Function Quit() As Boolean
        XDo($"mousemove --window {MainWindow} 20 12 click 1")
        Threading.Thread.Sleep(700)
        XDo($"mousemove --window {MainWindow} 30 40 click 1")
        Return App.WaitForExit(15000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If App IsNot Nothing AndAlso Not App.HasExited Then App.Kill()
    End Sub

End Class
