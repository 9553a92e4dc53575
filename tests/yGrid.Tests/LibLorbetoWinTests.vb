Imports System.IO
Imports LibLorbetoWin
Imports LibLorbetoWin.Globals

Public Class LibLorbetoWinTests

    <Fact>
    Public Sub SettingsAndWindowPlacesSurviveSavingAndLoading()
        ' GetTempFileName creates an empty file with a unique name.
        Dim SettingsFile As String = Path.GetTempFileName
        cSettings.LoadSettings(SettingsFile)
        cSettings.sSet("AppFontSize", 11)
        cSettings.sSet("UseRelative", False)
        Dim Placed As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(123, 45), .Size = New Size(300, 200)}
        cSettingsW.StoreWindowSettings("frmTest", Placed)
        ' sSet and StoreWindowSettings change only the loaded store; nothing reaches the file
        ' until this save.
        cSettings.SaveSettings(SettingsFile)

        ' Loading a fresh empty file replaces the store, so the window key is gone until the saved
        ' file is loaded again.
        cSettings.LoadSettings(Path.GetTempFileName)
        Assert.False(cSettingsW.IsSettingPresent("frmTestWindowTop"))
        cSettings.LoadSettings(SettingsFile)
        Dim Restored As New Form
        cSettingsW.ReadWindowSettings("frmTest", Restored, True)

        ' The stored value wins over the default, 11 over 9, while a missing key gives the default
        ' back, as "kept" shows.
        Assert.Equal(11, cSettings.sGet("AppFontSize", 9))
        Assert.False(cSettings.sGet("UseRelative", True))
        Assert.Equal("kept", cSettings.sGet("Missing", "kept"))
        Assert.True(cSettingsW.IsSettingPresent("frmTestWindowTop"))
        Assert.Equal(New Point(123, 45), Restored.Location)
        Assert.Equal(New Size(300, 200), Restored.Size)
    End Sub

    <Fact>
    Public Sub ExtractBetweenTagsTakesTheFirstSpanToTheEndOrNothing()
        Dim Text As String = "WeekendInfo:" & vbLf & " TrackName: ring" & vbLf & vbLf & "SessionInfo:" & vbLf & " Sessions:" & vbLf & vbLf
        ' The text after the first start tag is returned up to the end tag, leaving out both tags.
        Assert.Equal(vbLf & " TrackName: ring", cXML.ExtractBetweenTags(Text, "WeekendInfo:", vbLf & vbLf))
        ' With no end tag in the text, the span runs to the end and keeps the trailing blank line.
        Assert.Equal(" Sessions:" & vbLf & vbLf, cXML.ExtractBetweenTags(Text, "SessionInfo:" & vbLf, "DriverInfo:"))
        ' With no start tag, an empty string comes back.
        Assert.Equal("", cXML.ExtractBetweenTags(Text, "DriverInfo:", vbLf & vbLf))
    End Sub

    <Fact>
    Public Sub UpdateCheckFindsANewerVersionAndDownloadsItsUpdater()
        Using Site As New StaticServer(Path.Combine(RepoRoot, "stubs", "update-server"))
            ' The site is set before GenVersionLink and GenDetailsLink are called below.
            cSettings.sSet("UpdateSite", Site.Address)
            Dim Www As New clsWww
            Dim SaveFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString("N"))).FullName
            Dim Updater As New frmUpdater(Path.GetTempFileName, False)
            Dim Found As String = Nothing, Installed As String = Nothing
            AddHandler Updater.NewVersionAvailable, Sub(Version) Found = Version
            AddHandler Updater.InstallFile, Sub(Folder, Name) Installed = Path.Combine(Folder, Name)

            Updater.CheckForUpdate(False, Www.GenVersionLink("yGrid", False), Www.GenDetailsLink("yGrid", False), "yGridUpd.exe", SaveFolder, "1.0.0.0", "yGrid")

            Assert.Equal("1.1.0", Found)
            Assert.True(Updater.Visible)
            Assert.Contains("yGrid 1.1.0", Updater.Controls.OfType(Of TextBox).Single.Text)
            ' The only button starts the download, and InstallFile gives the folder and name that
            ' are joined above.
            Updater.Controls.OfType(Of Button).Single.PerformClick()
            Assert.True(File.Exists(Installed))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateCheckFindsNoNewerVersion()
        Using Site As New StaticServer(Path.Combine(RepoRoot, "stubs", "update-server"))
            cSettings.sSet("UpdateSite", Site.Address)
            Dim Www As New clsWww
            Dim Updater As New frmUpdater(Path.GetTempFileName, False)
            Dim Found As String = Nothing, Said As New List(Of String)
            AddHandler Updater.NewVersionAvailable, Sub(Version) Found = Version
            AddHandler Updater.Status, Sub(Message) Said.Add(Message)

            ' True asks for the beta links and the beta updater; no newer beta is served, so no
            ' event is raised, the window stays hidden and the last status says up to date.
            Updater.CheckForUpdate(False, Www.GenVersionLink("yGrid", True), Www.GenDetailsLink("yGrid", True), "yGridBetaUpd.exe", Path.GetTempPath, "1.0.0.0", "yGrid")

            Assert.Null(Found)
            Assert.False(Updater.Visible)
            Assert.Equal("yGrid is up to date.", Said.Last)
        End Using
    End Sub

End Class
