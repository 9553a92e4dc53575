' Sets up a borderless, movable window whose list allows no user sorting, no row selection and no
' multi-selection.
Partial Public Class clsDrawTrack : Inherits LibLorbetoWin.frmWindow

    Sub New(ByVal FormName As String, ByVal BGColor As Drawing.Color)
        MyBase.New(FormName, BGColor)
        Me.HideBorder()
        Me.List1.AllowUserSorting = False
        List1.AllowSelectableRows = False
        Me.AllowMultiSelect = False
        Me.AllowMoving = True
    End Sub

    Private Sub List1_Load(sender As Object, e As EventArgs) Handles List1.Load

    End Sub


End Class
