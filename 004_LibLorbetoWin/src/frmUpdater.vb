Imports System.Net
Imports LibLorbetoWin.Globals

''' <summary>
''' Checks the maker's site for a newer version, shows what it brings and downloads its updater.
''' </summary>
Public Class frmUpdater
    Inherits Form

    Public Event NewVersionAvailable(VersionString As String)
    Public Event Status(Message As String)
    Public Event InstallFile(SaveToFolder As String, UpdateFilename As String)
    Public Event Finished()

    Private mvarSettingsFile As String
    Private mvarSilent As Boolean
    Private txtDetails As New TextBox
    Private WithEvents btnDownload As New Button
    Private mvarUpdaterLink As String
    Private mvarUpdaterName As String
    Private mvarSaveFolder As String

    ''' <summary>
    ''' Each check's time is kept in SettingsFile; Silent checks never show the form.
    ''' </summary>
    Public Sub New(SettingsFile As String, Silent As Boolean)
        mvarSettingsFile = SettingsFile
        mvarSilent = Silent
        Text = "Update"
        ClientSize = New Size(420, 260)
        txtDetails.Multiline = True
        txtDetails.ReadOnly = True
        txtDetails.ScrollBars = ScrollBars.Vertical
        txtDetails.SetBounds(12, 12, 396, 200)
        btnDownload.Text = "Download"
        btnDownload.SetBounds(308, 222, 100, 28)
        Controls.AddRange({txtDetails, btnDownload})
    End Sub

    ''' <summary>
    ''' Reads the version at VersionLink and compares it with CurrentVersion. A newer one raises
    ''' NewVersionAvailable and, unless SuppressForm, shows its details with a Download button.
    ''' Status tells each step and Finished ends the check.
    ''' </summary>
    Public Sub CheckForUpdate(SuppressForm As Boolean, VersionLink As String, DetailsLink As String, UpdaterName As String, SaveFolder As String, CurrentVersion As String, ProductName As String)
        Try
            RaiseEvent Status("Checking for a new version of " & ProductName & "...")
            Dim Client As New WebClient
            Dim NewVersion As String = Client.DownloadString(VersionLink).Trim
            cSettings.sSet("LastUpdateCheck", Format(Now, "yyyy-MM-dd HH:mm"))
            cSettings.SaveSettings(mvarSettingsFile)

            If New Version(NewVersion) > New Version(CurrentVersion) Then
                RaiseEvent NewVersionAvailable(NewVersion)
                If Not SuppressForm And Not mvarSilent Then
                    mvarUpdaterLink = VersionLink.Substring(0, VersionLink.LastIndexOf("/"c) + 1) & UpdaterName
                    mvarUpdaterName = UpdaterName
                    mvarSaveFolder = SaveFolder
                    Text = ProductName & " " & NewVersion
                    txtDetails.Text = Client.DownloadString(DetailsLink)
                    Show()
                End If
            Else
                RaiseEvent Status(ProductName & " is up to date.")
            End If
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            RaiseEvent Status("Could not reach the update site.")
        End Try
        RaiseEvent Finished()
    End Sub

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Try
            RaiseEvent Status("Downloading " & mvarUpdaterName & "...")
            Call New WebClient().DownloadFile(mvarUpdaterLink, IO.Path.Combine(mvarSaveFolder, mvarUpdaterName))
            RaiseEvent Status(mvarUpdaterName & " is ready to install.")
            RaiseEvent InstallFile(mvarSaveFolder, mvarUpdaterName)
            Hide()
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
            RaiseEvent Status("Could not download " & mvarUpdaterName & ".")
        End Try
    End Sub

    ''' <summary>
    ''' Closing hides the form, so that a later check can show it again.
    ''' </summary>
    Private Sub frmUpdater_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

End Class
