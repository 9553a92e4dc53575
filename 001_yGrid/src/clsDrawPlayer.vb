' Sets up a movable, borderless window whose rows the user can neither sort nor select; it adds no
' rows of its own.
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.frmWindow

Public Class clsDrawPlayer
    Inherits LibLorbetoWin.frmWindow

    Public Sub New(FormName As String, BGColor As Color, HeaderRow() As String)
        MyBase.New(FormName, BGColor, HeaderRow)
        MyBase.AllowMoving = True
        MyBase.AllowUserSorting = False
        Me.List1.AllowSelectableRows = False
        MyBase.HideBorder()
    End Sub

    Private Sub List1_Load(sender As Object, e As EventArgs) Handles List1.Load

    End Sub

End Class
