' Shows a timing window of up to five rows around the player's race position, rebuilt from
' cDriverInfo.Grid on each UpdateList call. Each row holds the position, initials, the driver's
' gap and the difference between that driver's last lap and the player's. The player's own row
' leaves those last two columns blank.
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.Globals

Partial Public Class clsDrawTiming : Inherits LibLorbetoWin.frmWindow

    Sub New(ByVal FormName As String, ByVal BGColor As Drawing.Color, ByVal HeaderRow() As String)
        MyBase.New(FormName, BGColor, HeaderRow)
    End Sub

    Public Sub UpdateList()

        'Order by Race Pos

        Me.ClearRows()

        ' With fewer than two grid entries, the rows are still cleared but nothing is added or
        ' drawn.
        If cDriverInfo.Grid.Length >= 2 Then

            Try

                ' RacePos is one-based, while MyPos indexes Grid directly.
                Dim MyPos As Integer = cDriverInfo.Player.RacePos - 1

                Dim Row As clsRow
                Dim Cell As clsCell
                Dim Driver As clsDriver

                Dim GridSize As Integer = cDriverInfo.Grid.Count

                Dim Row_Start As Integer = 0
                Dim Row_End As Integer = 0

                ' For the leader the window shows rows 0 to 4, for last place the four ahead plus
                ' itself, and for anyone else two rows either side, clamped to the grid. For
                ' example, with 10 cars a player in 6th gives MyPos 5 and rows 3 to 7, while a
                ' player in 2nd gives only rows 0 to 3.
                If MyPos = 0 Then       'Leader
                    Row_Start = 0
                    Row_End = Math.Min(GridSize - 1, 4)
                ElseIf MyPos = cDriverInfo.Grid.Length - 1 Then     'Last
                    Row_Start = Math.Max(0, MyPos - 4)
                    Row_End = Math.Min(GridSize - 1, MyPos)
                Else
                    Row_Start = Math.Max(0, MyPos - 2)
                    Row_End = Math.Min(MyPos + 2, GridSize - 1)
                End If

                For c = Row_Start To Row_End

                    Driver = cDriverInfo.Grid(c)

                    Row = New clsRow

                    Row.DefaultAlignment = CellAlignment.Center

                    ' The position shown is the one-based grid index, not the driver's own
                    ' RacePos.
                    Cell = Row.AddCell(c + 1)
                    Cell = Row.AddCell(Driver.Initials)

                    If Driver.IsPlayer Then
                        Cell = Row.AddCell("")
                        Cell = Row.AddCell("")
                    Else
                        Cell = Row.AddCell(Math.Round(Driver.Gap, 2))

                        ' A negative gap is shown in clr_FasterLap.
                        If Driver.Gap < 0 Then
                            Cell.FG = clr_FasterLap
                        Else
                            Cell.FG = clr_SlowerLap
                        End If

                        ' The difference is positive when this driver's last lap was slower than
                        ' the player's. The colouring below is the reverse of the gap colouring,
                        ' so a negative difference shows clr_SlowerLap.
                        Dim LastLapDiff As Single = Driver.LastLapTime - cGlobals.Player.LastLapTime
                        Cell = Row.AddCell(SecondsToMMSSm(LastLapDiff))
                        Cell.Alignment = CellAlignment.Right

                        If LastLapDiff < 0 Then
                            Cell.FG = clr_SlowerLap
                        Else
                            Cell.FG = clr_FasterLap
                        End If

                    End If

                    Me.AddRow(Row)

                Next

            Catch ex As Exception
                cLog.AddAction(ex, System.Reflection.MethodInfo.GetCurrentMethod)
            End Try

            ' DrawGrid is outside the Try, so any rows added before an exception are still drawn.
            Me.DrawGrid()

        End If

    End Sub

    Public Sub Clear()
    End Sub

    Private Sub List1_Load(sender As Object, e As EventArgs) Handles List1.Load

    End Sub


End Class
