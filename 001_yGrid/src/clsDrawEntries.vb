' Builds an entry-list window on the shared frmWindow grid and fills it with every competitor in
' cDriverInfo. The constructor sets the alignment of the nine header columns and sorts ascending
' on the first column. Each UpdateList call rebuilds the grid from scratch, turning each
' competitor into a row through CreateEntryRow. Cells are added in header order, so the column
' positions in CreateEntryRow must stay in step with the header indices set here. Colours come
' from the driver's track surface, the player's state and the player's best lap at the moment of
' the call.
Imports iRacingSdkWrapper
Imports LibLorbeto
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.frmWindow
Imports LibLorbetoWin.Globals

Public Class clsDrawEntries
    Inherits LibLorbetoWin.frmWindow

    Public Sub New(FormName As String, BGColor As Color, HeaderRow() As String)
        MyBase.New(FormName, BGColor, HeaderRow)
        Me.Header.Cells(0).Alignment = CellAlignment.MiddleRight
        Me.Header.Cells(1).Alignment = CellAlignment.MiddleLeft
        Me.Header.Cells(2).Alignment = CellAlignment.MiddleRight
        Me.Header.Cells(3).Alignment = CellAlignment.MiddleCentre
        Me.Header.Cells(4).Alignment = CellAlignment.MiddleLeft
        Me.Header.Cells(5).Alignment = CellAlignment.MiddleCentre
        Me.Header.Cells(6).Alignment = CellAlignment.MiddleCentre
        Me.Header.Cells(7).Alignment = CellAlignment.MiddleCentre
        Me.Header.Cells(8).Alignment = CellAlignment.MiddleCentre
        ' Sorting ascending on column 0 orders rows by the race-position text that CreateEntryRow
        ' writes there.
        MyBase.SetupSort(0, SortOrder.Ascending)

    End Sub


    Public Sub UpdateList()

        ' Every call starts from an empty grid, so rows are never updated in place, and
        ' non-competitors are simply left out.
        MyBase.ClearRows()

        Dim dRow As clsRow

        Try

            For Each Entry As clsDriver In cDriverInfo
                If Entry.IsCompetitor Then
                    dRow = CreateEntryRow(Entry)
                    MyBase.AddRow(dRow)
                End If
            Next

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

        ' DrawGrid sits outside the Try, so if building a row fails part-way, the grid is still
        ' drawn with the rows added before the error.
        MyBase.DrawGrid()

    End Sub

    Private Function CreateEntryRow(Driver As clsDriver) As clsRow
        CreateEntryRow = New clsRow
        CreateEntryRow.FG = clr_DefaultDriver
        Dim cellRacePos As clsCell = CreateEntryRow.AddCell("")
        cellRacePos.Alignment = CellAlignment.MiddleLeft
        Dim cellCarNumber As clsCell = CreateEntryRow.AddCell("# " & Driver.CarNumber)
        SetClassColour(Driver, cellCarNumber)
        cellCarNumber.Alignment = CellAlignment.MiddleLeft
        Dim cellName As clsCell = CreateEntryRow.AddCell(Driver.UserName)
        CreateEntryRow.AddCell(Driver.FormattedIrating()).FG = clr_Pits
        CreateEntryRow.AddCell(Driver.LicString).FG = GetLicenseColour(Driver)

        Dim cellTrackStatus As clsCell = CreateEntryRow.AddCell("")
        cellTrackStatus.Alignment = CellAlignment.MiddleCentre
        cellTrackStatus.FG = clr_Pits

        Dim cellBestLapTime As clsCell = CreateEntryRow.AddCell("")
        cellBestLapTime.Alignment = CellAlignment.MiddleCentre

        ' A position of 0 or less gets the placeholder 999, a value larger than any real position
        ' in the sorted column.
        Dim pos As Integer = Driver.RacePos

        If pos > 0 Then
            cellRacePos.Text = pos
        Else
            cellRacePos.Text = "999"
        End If


        Dim cellClassBestLapTime As clsCell = CreateEntryRow.AddCell("")
        ' The trailing EST cell makes the row's nine cells match the header.
        Dim cellEST As clsCell = CreateEntryRow.AddCell("")

        cellTrackStatus.Text = TrackStatus(Driver)

        ' Only the first matching branch applies. A car not in the world is greyed even if it is
        ' the player. The off-track highlight is used only when both the alerts bar and the hazard
        ' form are off. The player's row background is set only when neither earlier case holds.
        If Driver.TrackSurface = iRacingSdkWrapper.TrackSurfaces.NotInWorld Then
            cellCarNumber.FG = clr_NotInWorld
            cellName.FG = clr_NotInWorld
            cellTrackStatus.FG = clr_NotInWorld
        ElseIf Driver.IsOrWasOfftrack And Not UseAlertsBar And Not UseHazardForm Then
            cellTrackStatus.FG = Color.Black
            cellTrackStatus.BG = clr_OffTrack
        ElseIf Driver.IsPlayer Then
            cellCarNumber.FG = clr_PlayerDriverListFG
            cellName.FG = clr_PlayerDriverListFG
            CreateEntryRow.BG = clr_PlayerDriverListBG
        ElseIf Driver.TrackSurface = TrackSurfaces.AproachingPits Then
            cellCarNumber.FG = clr_Pits
            cellName.FG = clr_Pits
            cellTrackStatus.FG = clr_Pits
        Else
            cellCarNumber.FG = clr_DefaultDriver
            cellName.FG = clr_DefaultDriver
        End If

        ' The driver's fastest qualifying time is used only in a race session and only when the
        ' driver has no best lap of their own; otherwise '--' stays.
        Dim BestLapTime As String = "--"

        If Driver.BestLapTime > 0 Then
            BestLapTime = SecondsToMMSSmmm(Driver.BestLapTime)
        ElseIf cSessionInfo.CurrentSession.Type = SessionType.Race Then
            Dim QualifyTime As String = cSessionInfo.QualySession.PositionByCarIDX(Driver.CarIDX).FastestTime

            If QualifyTime > 0 Then
                BestLapTime = SecondsToMMSSmmm(QualifyTime)
            End If

        End If

        ' With a best lap number such as 7, the text becomes the time followed by ' [7]'.
        If Driver.BestLapNum > 0 Then
            cellBestLapTime.Text = BestLapTime & " [" & CStr(Driver.BestLapNum) & "]"
        Else
            cellBestLapTime.Text = BestLapTime
        End If

        'cell background colors
        If Not Driver.IsPlayer AndAlso cGlobals.Player.TrackSurface = TrackSurfaces.OnTrack Then
            ' Shading applies only to other cars being driven while the player is on track. An
            ' absolute distance under 10 gets clr_ProxBG, from 10 up to under 20 gets
            ' clr_ProxBGLow, and beyond that nothing changes.
            If Driver.IsDriving Then
                If Math.Abs(Driver.DistanceFromPlayerMorY) < 10 Then
                    cellName.BG = clr_ProxBG
                ElseIf Math.Abs(Driver.DistanceFromPlayerMorY) < 20 Then
                    cellName.BG = clr_ProxBGLow
                End If
            End If
        End If

        'cell foreground colour
        If Driver.BestLapTime > 0 And cGlobals.Player.BestLapTime > 0 And Driver.BestLapTime > cGlobals.Player.BestLapTime Then
            ' Both best laps must be positive to compare. A driver whose best lap is longer than
            ' the player's gets clr_FasterLap, a shorter one gets clr_SlowerLap, and equal or
            ' missing times get clr_NoLapTime.
            cellBestLapTime.FG = clr_FasterLap
        ElseIf Driver.BestLapTime > 0 And cGlobals.Player.BestLapTime > 0 And Driver.BestLapTime < cGlobals.Player.BestLapTime Then
            cellBestLapTime.FG = clr_SlowerLap
        Else
            cellBestLapTime.FG = clr_NoLapTime
        End If


        ' This column shows the driver's Gap, not a lap time. A positive gap is coloured
        ' clr_SlowerLap and zero or negative clr_FasterLap, and the player's own row leaves it
        ' blank.
        If Driver.IsDriving And Not Driver.IsPlayer Then
            cellClassBestLapTime.Text = SecondsToMMSSm(Driver.Gap)
            cellClassBestLapTime.Alignment = CellAlignment.MiddleCentre
            If Driver.Gap > 0 Then cellClassBestLapTime.FG = clr_SlowerLap Else cellClassBestLapTime.FG = clr_FasterLap
        End If

        If Driver.IsDriving Then
            cellEST.Text = SecondsToMMSSm(Driver.CarClassEstLapTime)
        End If


    End Function


    Public Sub Clear()

    End Sub

    Private Sub List1_Load(sender As Object, e As EventArgs) Handles List1.Load

    End Sub

End Class
