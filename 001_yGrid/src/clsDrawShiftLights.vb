' Draws a ten-light shift indicator as a single row in a borderless, transparent window, with the
' font size taken from the ShifterScale setting. The constructor sets the font and window style
' once. Each UpdateList call then reads live RPM and clutch telemetry and the player car's shift
' thresholds, rebuilds the cells of that one row, and redraws the grid.
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.Globals

Partial Public Class clsDrawShiftLights : Inherits LibLorbetoWin.frmWindow

    Sub New(ByVal FormTitle As String)
        MyBase.New(FormTitle)
        Me.Text = FormTitle
        ' ShifterScale 1, 2 or 3 selects an 18, 24 or 36 point bold font, and 2 is passed as the
        ' default value.
        Dim fs As Integer = cSettings.sGet("ShifterScale", 2)
        Dim fs_points As Integer
        If fs = 1 Then             'Small
            fs_points = 18
        ElseIf fs = 2 Then         'Normal
            fs_points = 24
        ElseIf fs = 3 Then         'Large
            fs_points = 36
        End If
        List1.SetFont(New Drawing.Font("Segoe UI", fs_points, Drawing.FontStyle.Bold))
        Me.HideBorder()
        Me.MakeTransparent()
        Me.AllowMultiSelect = False
        Me.AllowUserSorting = False
        List1.AllowSelectableRows = False
        List1.ChangeWidthPadding(4)
    End Sub


    Public Sub UpdateList()

        Try

            Dim CurrentRPM As Single = cGlobals.Telem.RPM.Value
            Dim RedLine As Single = PlayerCar.DriverCarRedLine
            Dim FirstRPM As Single = PlayerCar.DriverCarSLFirstRPM
            Dim ShiftRPM As Single = PlayerCar.DriverCarSLShiftRPM
            Dim LastRPM As Single = PlayerCar.DriverCarSLLastRPM
            Dim MaxRPM As Single = PlayerCar.DriverCarRedLine
            Dim BlinkRPM As Single = PlayerCar.DriverCarSLBlinkRPM
            Dim IdleRPM As Single = PlayerCar.DriverCarIdleRPM

            Dim NeedsShift As Boolean = False

            ' Step splits the span from FirstRPM to LastRPM into four bands for the outer light
            ' pairs. For example, FirstRPM 5000 and LastRPM 7000 give a Step of 500, so the pairs
            ' light at 5000, 5500, 6000 and 6500.
            Dim [Step] As Single = (LastRPM - FirstRPM) / 4

            Dim Row_Lights As clsRow
            Dim Cell As clsCell

            ' The first row is reused with its cells cleared, so repeated calls rebuild the same
            ' row instead of adding new ones.
            If List1.RowCount > 0 Then
                Row_Lights = List1.Row(0)
                Row_Lights.Cells.Clear()
            Else
                Row_Lights = New clsRow
                Me.AddRow(Row_Lights)
            End If

            ' Only a clutch value strictly between 0.9 and 1 sets NeedsShift and tints the row
            ' background; a value of exactly 1 does not.
            If cGlobals.Telem.Clutch.Value <> 1 And cGlobals.Telem.Clutch.Value > 0.9 Then
                NeedsShift = True
            Else
                NeedsShift = False
            End If

            If NeedsShift Then
                Row_Lights.BG = clr_ClutchBG
            Else
                Row_Lights.BG = Drawing.Color.Transparent
            End If

            ' All ten lights start in the blink colour at or above BlinkRPM and dark slate gray
            ' below it, so the threshold checks that follow only recolour some of them.
            For i = 1 To 10
                Cell = Row_Lights.AddCell("●")
                Cell.Alignment = CellAlignment.Center
                If CurrentRPM >= BlinkRPM Then
                    Cell.FG = clr_ShifterBlink
                Else
                    Cell.FG = Drawing.Color.DarkSlateGray
                End If
            Next

            ' Below BlinkRPM the lights fill inward from both ends: pairs (0,9) and (1,8) turn
            ' green, then (2,7) and (3,6) turn yellow. The centre pair (4,5) turns red only once
            ' ShiftRPM is reached, independent of Step.
            If CurrentRPM < BlinkRPM Then
                If CurrentRPM >= ShiftRPM Then
                    Row_Lights.Cells(4).FG = clr_ShifterRed
                    Row_Lights.Cells(5).FG = clr_ShifterRed
                End If
                If CurrentRPM >= FirstRPM Then
                    Row_Lights.Cells(0).FG = clr_ShifterGreen
                    Row_Lights.Cells(9).FG = clr_ShifterGreen
                End If
                If CurrentRPM >= FirstRPM + [Step] Then
                    Row_Lights.Cells(1).FG = clr_ShifterGreen
                    Row_Lights.Cells(8).FG = clr_ShifterGreen
                End If
                If CurrentRPM >= FirstRPM + ([Step] * 2) Then
                    Row_Lights.Cells(2).FG = clr_ShifterYellow
                    Row_Lights.Cells(7).FG = clr_ShifterYellow
                End If
                If CurrentRPM >= FirstRPM + ([Step] * 3) Then
                    Row_Lights.Cells(3).FG = clr_ShifterYellow
                    Row_Lights.Cells(6).FG = clr_ShifterYellow
                End If
            End If

            ' The redraw sits inside the Try, so if building the row throws, the exception is
            ' logged against this method and the grid is not redrawn on that call.
            Me.DrawGrid()

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
        End Try
    End Sub


    Public Sub Clear()
    End Sub


    Private Sub List1_Load(sender As Object, e As EventArgs) Handles List1.Load

    End Sub
End Class
