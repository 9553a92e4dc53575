' Small draggable window that shows a distance and another car's speed, with units chosen by
' Metric. A drag starts from a mouse-down on the form or on either value label. SaveAndHide and
' ShowAndRestore form a pair that keeps the window position in cSettingsW under the frmWarning
' name, with a fixed default position when nothing has been saved. HideIfVisible hides the window
' without storing its position.
Imports LibLorbetoWin.Globals

Public Class frmWarning

    Private Sub frmWarning_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown

        cFormSubs.StartMove(Me)

    End Sub

    Private Sub frmWarning_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged

    End Sub

    Private Sub frmWarning_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

    End Sub

    Public Sub UpdateForm(ByVal Distance As Integer, ByVal TheirSpeed As Integer)
        Try

            Dim DistanceLabel As String
            Dim SpeedLabel As String

            ' Metric shows e.g. 25 and 180 as 25m and 180 km/h; otherwise they show as 25y and 180
            ' mph, the speed suffix carrying its own leading space.
            If Metric Then
                DistanceLabel = "m"
                SpeedLabel = " km/h"
            Else
                DistanceLabel = "y"
                SpeedLabel = " mph"
            End If

            lblDistance.Text = Distance & DistanceLabel
            lblTheirSpeed.Text = TheirSpeed & SpeedLabel

        Catch ex As Exception
            ' Errors are logged with this method's identity rather than raised to the caller.
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try
    End Sub

    Private Sub lblDistance_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lblDistance_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblDistance.MouseDown
        cFormSubs.StartMove(Me)
    End Sub

    Private Sub lblTheirSpeed_Click(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub lblTheirSpeed_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTheirSpeed.MouseDown
        cFormSubs.StartMove(Me)
    End Sub

    Public Sub SaveAndHide()
        ' Position is stored only from a visible window that is neither minimised nor maximised,
        ' so a hidden or maximised state is not saved as the layout.
        If Me.WindowState = FormWindowState.Normal And Me.Visible Then
            cSettingsW.StoreWindowSettings("frmWarning", Me)
        End If

        Me.Visible = False
    End Sub

    Public Sub ShowAndRestore()
        Try
            ' Restoring only when hidden keeps an already visible window where the user left it;
            ' if setting Visible throws, the catch shows the window with Show and still restores
            ' its position.
            If Not Me.Visible Then
                Me.Visible = True
                RestoreWindowPos()
            End If
        Catch ex As Exception
            Me.Show()
            RestoreWindowPos()
        End Try
    End Sub

    Private Sub RestoreWindowPos()
        Try
            ' The saved top value is taken as the sign that a stored layout exists; any failure
            ' here is swallowed, leaving the window where it is.
            If Not cSettingsW.IsSettingPresent("frmWarningWindowTop") Then
                'set some sensible defaults - can be overridden by saved settings later.
                Me.Left = 10
                Me.Top = 300
            Else
                Call cSettingsW.ReadWindowSettings("frmWarning", Me, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmWarning_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub lblTheirSpeed_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTheirSpeed.Click

    End Sub

    Private Sub Label1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Public Sub HideIfVisible()
        If Me.Visible Then
            Me.Visible = False
        End If

    End Sub
End Class
