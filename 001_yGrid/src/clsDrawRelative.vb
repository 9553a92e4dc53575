' Builds a relative window showing the player's row with up to three neighbouring cars on each
' side. UpdateList filters cDriverInfo and sorts the remaining drivers with
' clsDistFromPlayerComparer. It then finds the player in the sorted array, takes the neighbours on
' either side and rebuilds the grid. CreateRelativeRow turns each driver into an eleven-cell row
' whose colours reflect lap, class, pit, off-track and proximity state. Errors in either method
' are logged through cLog rather than raised.
Imports iRacingSdkWrapper
Imports LibLorbeto
Imports LibLorbeto.cColours
Imports LibLorbetoControls.CustomControls
Imports LibLorbetoWin.Globals

Public Class clsDrawRelative
    Inherits LibLorbetoWin.frmWindow

    Public Sub New(FormName As String, BGColor As Color, HeaderRow() As String)
        MyBase.New(FormName, BGColor, HeaderRow)
    End Sub

#Region "relative"
    Public Sub UpdateList()
        Try

            Dim list As New List(Of clsDriver)

            For Each driver As clsDriver In cDriverInfo
                If driver.IsPlayer Then
                    list.Add(driver)
                ElseIf Not driver.IsSpectator AndAlso (Not driver.TrackSurface = TrackSurfaces.NotInWorld And driver.RPM > 0) AndAlso Not (driver.IsPaceCar And Not driver.TrackSurface = TrackSurfaces.OnTrack) Then
                    list.Add(driver)
                End If
            Next

            ' Returning here skips ClearRows, so an empty list leaves the previous rows on screen.
            If list.Count = 0 Then Exit Sub

            Dim arrDrivers(list.Count - 1) As clsDriver

            For i As Integer = 0 To list.Count - 1
                arrDrivers(i) = list(i)
            Next

            ' Entries before the player's index become cars ahead and entries after become cars
            ' behind, so the comparer's order decides which side each car lands on.
            Array.Sort(arrDrivers, New DriverComparer.clsDistFromPlayerComparer)

            Dim predicate As New Predicate(Of clsDriver)(AddressOf DriverComparer.FindPlayerInArray)
            ' If the player is missing from the array, FindIndex gives -1 and the indexing throws;
            ' the Catch logs this without redrawing.
            Dim playerIndex As Integer = Array.FindIndex(arrDrivers, predicate)
            Dim pRow As clsRow = CreateRelativeRow(arrDrivers(playerIndex))

            Dim CarsAhead As New clsCollection(Of clsRow), CarsBehind As New clsCollection(Of clsRow)

            Dim Row As clsRow

            Dim i2 As Integer = 0

            ' Walking down from the player collects the nearest car ahead first and stops after
            ' three. With the player at index 5, this takes 4, 3 and 2.
            For n = playerIndex - 1 To 0 Step -1
                Row = CreateRelativeRow(arrDrivers(n))
                CarsAhead.Add(Row)

                i2 = i2 + 1
                If i2 = 3 Then Exit For
            Next
            i2 = 0
            ' This loop takes at most three cars behind, nearest first. With the player at index 5
            ' and eight drivers, it takes 6 and 7.
            For n = playerIndex + 1 To arrDrivers.Length - 1
                Row = CreateRelativeRow(arrDrivers(n))
                CarsBehind.Add(Row)
                i2 = i2 + 1
                If i2 = 3 Then Exit For
            Next

            ' The grid is cleared only after every row is built, so an exception above leaves the
            ' old rows visible.
            MyBase.ClearRows()

            ' The collection is read here with indices 1 to Count. Going backwards puts the
            ' farthest car ahead on top, so the example gives rows 2, 3, 4, player, 6, 7.
            For i = CarsAhead.Count To 1 Step -1
                MyBase.AddRow(CarsAhead(i))
            Next

            pRow.BG = clr_GridHightlightBG
            MyBase.AddRow(pRow)

            For Each Row In CarsBehind
                MyBase.AddRow(Row)
            Next

            MyBase.DrawGrid()

        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)

        End Try

    End Sub


    ''' <summary>
    ''' Builds an eleven-cell row. Cells are added empty in column order and filled inside the Try,
    ''' so an exception part-way still returns the row with the remaining cells blank.
    ''' </summary>
    Private Function CreateRelativeRow(Driver As clsDriver) As clsRow
        CreateRelativeRow = New clsRow
        Dim distStr As String = ""

        Dim cellRacePos As clsCell = CreateRelativeRow.AddCell("")

        Dim cellCarNumber As clsCell = CreateRelativeRow.AddCell("")
        cellCarNumber.Alignment = CellAlignment.MiddleCentre
        Dim cellCarName As clsCell = CreateRelativeRow.AddCell("")
        Dim cellRaceGap As clsCell = CreateRelativeRow.AddCell("")
        cellRaceGap.Alignment = CellAlignment.MiddleCentre

        Dim cellDistFromPlayer As clsCell = CreateRelativeRow.AddCell("")
        cellDistFromPlayer.Alignment = CellAlignment.MiddleCentre

        Dim cellSpeed As clsCell = CreateRelativeRow.AddCell("")
        cellSpeed.Alignment = CellAlignment.MiddleCentre

        Dim cellCarIRating As clsCell = CreateRelativeRow.AddCell("")
        Dim cellCarLicense As clsCell = CreateRelativeRow.AddCell("")

        Dim cellCarStatus As clsCell = CreateRelativeRow.AddCell("")
        cellCarStatus.Alignment = CellAlignment.MiddleCentre

        Dim cellLastLapTime As clsCell = CreateRelativeRow.AddCell("")
        cellLastLapTime.Alignment = CellAlignment.MiddleCentre

        Dim cellYF As clsCell = CreateRelativeRow.AddCell("")
        cellYF.Alignment = CellAlignment.MiddleLeft

        Dim col As Color

        Try

            cellRacePos.Text = Driver.RacePos
            ' One lap colour drives the position and name, and also the car number in single-class
            ' races; in multi-class races the number takes the class colour instead.
            col = cDriverInfo.GetLapColour(Driver)
            cellRacePos.FG = col

            cellCarNumber.Text = "#" & Driver.CarNumber
            If cWeekendInfo.MultiClassRace Then
                SetClassColour(Driver, cellCarNumber)
            Else
                cellCarNumber.FG = col
            End If

            cellCarName.Text = Driver.UserName
            cellCarName.FG = col

            If Not Driver.IsPaceCar Then
                cellCarIRating.Text = Driver.FormattedIrating
                cellCarIRating.FG = clr_DefaultDriver
                cellCarLicense.Text = Driver.FormattedLicence
                cellCarLicense.FG = GetLicenseColour(Driver)
            Else
                cellCarIRating.Text = ""
                cellCarLicense.Text = ""
                cellCarIRating.FG = clr_DefaultDriver
                cellCarLicense.FG = clr_DefaultDriver
                cellCarLicense.BG = Color.Empty
            End If


            If Not Driver.IsPlayer Then
                Dim rawGap As Single = Driver.Gap
                ' A gap of exactly 999 prints '--' instead of a time, and the player's own gap
                ' cell stays empty.
                If rawGap = 999 Then
                    cellRaceGap.Text = "--"
                Else
                    cellRaceGap.Text = SecondsToMMSSm(rawGap)
                End If

            End If

            If Driver.IsPlayer Then
                cellDistFromPlayer.Text = ""
            Else
                If Metric Then distStr = "m" Else distStr = "yd"
                Dim dist As Single = Driver.DistanceFromPlayerMorY
                ' Distances under 10 either way keep one decimal, so -7.46 gives '-7.5m' in
                ' metric. Larger ones are whole, so 123.4 gives '123yd' otherwise. Exactly 0 shows
                ' '0' with no unit.
                If dist = 0 Then
                    cellDistFromPlayer.Text = 0
                ElseIf Math.Abs(dist) < 10 Then
                    cellDistFromPlayer.Text = Math.Round(CDbl(dist), 1) & distStr
                Else
                    cellDistFromPlayer.Text = Math.Round(CDbl(dist), 0) & distStr
                End If
                cellDistFromPlayer.FG = clr_DefaultDriver

            End If


            cellCarStatus.Text = TrackStatus(Driver)
            cellCarStatus.FG = clr_DefaultDriver

            If Driver.LastLapTime > 0 Then cellLastLapTime.Text = SecondsToMMSSmmm(Driver.LastLapTime) Else cellLastLapTime.Text = ""

            ' For other competitors, the last lap is compared with the player's. A driver at 92.5
            ' against the player's 91.25 shows ' (+1.25)' in clr_FasterLap, and a shorter lap
            ' shows a negative delta in clr_SlowerLap. Equal or missing times use clr_NoLapTime.
            If Driver.IsOtherCompetitor Then
                If Driver.LastLapTime > 0 And cGlobals.Player.LastLapTime > 0 And Driver.LastLapTime > cGlobals.Player.LastLapTime Then
                    cellLastLapTime.Text &= " (+" & Math.Round(Driver.LastLapTime - cGlobals.Player.LastLapTime, 2) & ")"
                    cellLastLapTime.FG = clr_FasterLap
                ElseIf Driver.LastLapTime > 0 And cGlobals.Player.LastLapTime > 0 And Driver.LastLapTime < cGlobals.Player.LastLapTime Then
                    cellLastLapTime.FG = clr_SlowerLap
                    cellLastLapTime.Text &= " (" & Math.Round(Driver.LastLapTime - cGlobals.Player.LastLapTime, 2) & ")"
                Else
                    cellLastLapTime.FG = clr_NoLapTime
                End If
            End If

            cellYF.Text = Driver.YellowFlags
            cellYF.FG = clr_DefaultDriver

            If Metric Then distStr = " kmh" Else distStr = " mph"
            ' Speed is rounded to a whole number first, so the checks below compare the rounded
            ' value.
            Dim Speed As Integer = CInt(Math.Round(Driver.EstimatedSpeedKMHorMPH, 0))
            cellSpeed.Text = Speed & distStr
            cellSpeed.FG = Color.Gray

            If Not Driver.IsPlayer Then
                If Speed > 0 And Speed < 50 Then cellSpeed.FG = clr_ProxBGLow

                ' This can override the low-speed colour. Take a player above 80, say at 150, and
                ' a car on or off track with a positive distance below 1000: if that car is under
                ' 60 (40% of 150), it shows clr_OffTrack.
                If (Driver.TrackSurface = TrackSurfaces.OnTrack Or Driver.TrackSurface = TrackSurfaces.OffTrack) AndAlso cGlobals.PlayerSpeedKPHorMPH > 80 AndAlso Speed < cGlobals.PlayerSpeedKPHorMPH * 0.4 AndAlso (Driver.DistanceFromPlayerMorY > 0 And Driver.DistanceFromPlayerMorY < 1000) Then cellSpeed.FG = clr_OffTrack

            End If


            ' Darkening runs after the per-cell colours are set, dimming them by 40 when
            ' approaching the pits and by 80 in the stall. The off-track and proximity colours set
            ' afterwards are not dimmed.
            For Each cell As clsCell In CreateRelativeRow.Cells
                If Driver.TrackSurface = TrackSurfaces.AproachingPits Then
                    cell.FG = Darken(cell.FG, 40)
                ElseIf Driver.TrackSurface = TrackSurfaces.InPitStall Then
                    cell.FG = Darken(cell.FG, 80)
                End If
            Next

            If Not Driver.IsPlayer Then
                ' Only cars with a positive distance greater than 10 get the off-track highlight
                ' on their status cell.
                If Driver.IsOrWasOfftrack AndAlso Driver.DistanceFromPlayerMorY > 10 Then
                    cellCarStatus.FG = Color.Black
                    cellCarStatus.BG = clr_OffTrack
                End If


                If cGlobals.Player.TrackSurface = TrackSurfaces.OnTrack AndAlso (Driver.TrackSurface = TrackSurfaces.AproachingPits Or Driver.TrackSurface = TrackSurfaces.OnTrack Or Driver.TrackSurface = TrackSurfaces.OffTrack) AndAlso cGlobals.PlayerSpeedKPHorMPH > 10 Then
                    cellDistFromPlayer.FG = Color.White
                    ' Val reads the leading number of the distance text written above and ignores
                    ' the unit, so '-7.5m' gives -7.5 and falls in the 10 band.
                    If Math.Abs(Val(cellDistFromPlayer.Text)) <= 10 Then
                        cellDistFromPlayer.BG = clr_ProxBG
                    ElseIf Math.Abs(Val(cellDistFromPlayer.Text)) <= 20 Then
                        cellDistFromPlayer.BG = clr_ProxBGLow
                    End If
                End If
            End If
        Catch ex As Exception
            cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod)
        End Try

    End Function

    Public Sub Clear()

    End Sub

#End Region

    Private Sub List1_Load(sender As Object, e As EventArgs) Handles List1.Load

    End Sub

End Class
