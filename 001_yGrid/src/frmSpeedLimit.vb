Imports LibLorbetoWin.Globals

''' <summary>
''' The pit-lane speed window: the limit and the player's speed, which stands out while it is over
''' the limit.
''' </summary>
Public Class frmSpeedLimit

    Private Sub frmSpeedLimit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown, Label1.MouseDown, lblLimit.MouseDown, lblSpeed.MouseDown
        cFormSubs.StartMove(Me)
    End Sub

    Public Sub UpdateForm(ByVal Limit As Integer, ByVal Speed As Integer)
        Try
            ' The unit follows the shared Metric switch, as in frmWarning.
            Dim SpeedLabel As String = If(Metric, " km/h", " mph")

            lblLimit.Text = Limit & SpeedLabel
            lblSpeed.Text = Speed & SpeedLabel

            If Speed > Limit Then
                lblSpeed.BackColor = Color.Red
                lblSpeed.ForeColor = Color.White
            Else
                lblSpeed.BackColor = Color.Black
                lblSpeed.ForeColor = Color.LightGreen
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Public Sub SaveAndHide()
        ' Position is stored only while the form is shown and in its normal state.
        If Me.WindowState = FormWindowState.Normal And Me.Visible Then
            cSettingsW.StoreWindowSettings("frmSpeedLimit", Me)
        End If

        Me.Visible = False
    End Sub

    Public Sub ShowAndRestore()
        ' Position is restored only when the form goes from hidden to shown.
        If Me.Visible Then Exit Sub
        Me.Visible = True
        If cSettingsW.IsSettingPresent("frmSpeedLimitWindowTop") Then
            cSettingsW.ReadWindowSettings("frmSpeedLimit", Me, False)
        Else
            Me.Left = 10
            Me.Top = 100
        End If
    End Sub

End Class
