Imports LibLorbetoWin.Globals

''' <summary>
''' The About box: the program's product, version and maker, and a link to the maker's site.
''' </summary>
Public Class frmAbout
    Inherits Form

    Private lblProduct As New Label
    Private WithEvents lnkLink As New LinkLabel
    Private btnOK As New Button

    ''' <summary>
    ''' Builds the dialog in code at a fixed 320 by 150 client size, with OK at the bottom right.
    ''' </summary>
    Public Sub New()
        Text = "About " & Application.ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 150)

        lblProduct.Text = Application.ProductName & vbNewLine & "Version " & Application.ProductVersion & vbNewLine & Application.CompanyName
        lblProduct.SetBounds(12, 12, 296, 66)
        lnkLink.Text = "Donate"
        ' Links(0) is the link spanning the whole text; its LinkData is the address the click
        ' hands to cFile.RunFile, here the UpdateSite setting ending in a slash.
        lnkLink.Links(0).LinkData = New clsWww().Site()
        lnkLink.SetBounds(12, 84, 296, 22)
        btnOK.Text = "OK"
        btnOK.DialogResult = DialogResult.OK
        btnOK.SetBounds(233, 114, 75, 26)
        ' Enter presses OK, and its DialogResult closes the box when it is shown with ShowDialog.
        AcceptButton = btnOK
        Controls.AddRange({lblProduct, lnkLink, btnOK})
    End Sub

    ''' <summary>
    ''' Makes the link a Register link to Url.
    ''' </summary>
    Public Sub ChangeDonateToRegister(Url As String, ProgramName As String)
        lnkLink.Text = "Register " & ProgramName
        ' Replaces the address the click opens; Url is used as given, with no slash added.
        lnkLink.Links(0).LinkData = Url
    End Sub

    Private Sub lnkLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkLink.LinkClicked
        Try
            cFile.RunFile(e.Link.LinkData)
        Catch ex As Exception
            ' A failure to open the link is logged and shown rather than thrown out of the click
            ' event.
            LogAndShow(ex, Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

End Class
