' Drives the program's overlay windows from the current telemetry, session and driver data. The
' constructor puts the grid windows into one collection so that font, on-top, clearing and
' save-and-hide calls reach them together. The warning and pit speed forms sit outside that
' collection and are handled by name. UpdateAll is the per-refresh entry point: it decides whether
' the player's windows should be hidden, then shows each enabled window and rebuilds its rows,
' either in place (track and player) or by clearing and re-adding (alerts, debug, YAML). A busy
' counter stops a second UpdateAll from running while one is in progress.
Imports LibLorbeto
Imports LibLorbetoWin
Imports LibLorbetoWin.Globals

Imports System.Windows.Forms
Imports iRacingSdkWrapper

Public Class clsDraw
	Public Event ResetConnection()
	''' <summary>
	''' Time the hazard warning was last brought forward; it starts at the DateTime default, so the
	''' first warning is shown at once.
	''' </summary>
	Private LastWarningUpdate As DateTime
	Private fSpeed As New clsDrawPitSpeed
	Private fWarning As New frmWarning
	Private fYAML As New clsDrawYaml("YAML", GridBGColour, {"Raw YAML"})
	Private fRelative As New clsDrawRelative("Relative", GridBGColour, {"Pos", "Num", "Name", "Gap", "Dist", "Speed", "IR", "Lic", "Status", "Last", "YF"})
	Private fEntries As New clsDrawEntries("Entries", GridBGColour, {"Pos", "Car", "Name", "IR", "SR", "Status", "Best Lap", "Gap", "EST"})
	Private fShiftLights As New clsDrawShiftLights("ShiftLights")
	Private fTiming As New clsDrawTiming("Timing", GridBGColour, {"Pos", "Init", "Gap", "Lap"})
	Private fDebug As New clsDrawDebug("Debug", GridBGColour, {"Pos", "Name", "DistMoved"})
	Private fAlerts As New clsDrawAlerts("Alerts", GridBGColour, {"Car #", "Dist"})
	Private fTrack As New clsDrawTrack("Event Details", GridBGColour)
	''' <summary>
	''' The header arrays fix each grid's column order; UpdatePlayer adds its seven cells in exactly
	''' this order.
	''' </summary>
	Private fPlayer As New clsDrawPlayer("Player", GridBGColour, {"Speed", "Fuel Left", "Last Lap", "This Lap", "Fuel Laps", "Remain", "Inc"})
	''' <summary>
	''' Re-entry guard for UpdateAll: non-zero while an update runs, and reset to zero when it
	''' finishes, even after a logged exception.
	''' </summary>
	Private BusyCount As Integer = 0
	''' <summary>
	''' Holds the grid windows as frmWindow; fWarning and fSpeed are not in it, so loops over it
	''' never reach them.
	''' </summary>
	Private colWindows As New Collection

	Sub New()
		colWindows.Add(fYAML)
		colWindows.Add(fRelative)
		colWindows.Add(fEntries)
		colWindows.Add(fShiftLights)
		colWindows.Add(fTiming)
		colWindows.Add(fAlerts)
		colWindows.Add(fTrack)
		colWindows.Add(fPlayer)
		colWindows.Add(fDebug)
	End Sub

	Public Sub SetFont(ByVal NewFont As Font)
		' The shift lights keep the font their ShifterScale gives them.
		For Each W As frmWindow In colWindows
			If W IsNot fShiftLights Then W.SetListFont(NewFont)
		Next
	End Sub

	''' <summary>
	''' Only the collection windows change their on-top state; the warning and pit speed forms keep
	''' theirs.
	''' </summary>
	Public Sub SetOnTop(ByVal Ontop As Boolean)
		For Each W As frmWindow In colWindows
			W.MakeOnTop(Ontop)
		Next
	End Sub

	Sub UpdateTiming()
		fTiming.UpdateList()
	End Sub

	Sub UpdateShiftLights()
		fShiftLights.UpdateList()
	End Sub

	''' <summary>
	''' Rebuilds the alerts grid from scratch on each call, with one row per competitor whose RPM is
	''' above zero, showing car number and rounded distance from the player; the grid's own sort on
	''' distance decides the order.
	''' </summary>
	Sub UpdateAlerts()
		Dim Row As LibLorbetoControls.CustomControls.clsRow
		Dim Cell As LibLorbetoControls.CustomControls.clsCell
		Dim Distance As Single

		fAlerts.ClearRows()

		For Each Driver As clsDriver In cDriverInfo
			If Driver.IsCompetitor And Driver.RPM > 0 Then
				Dim LapColour As Color = cDriverInfo.GetLapColour(Driver)
				Distance = Driver.DistanceFromPlayerMorY
					Row = New LibLorbetoControls.CustomControls.clsRow

				'#
				Cell = Row.AddCell("# " & Driver.CarNumber)
					Cell.Alignment = LibLorbetoControls.CustomControls.CellAlignment.hCentre
					If Driver.IsPlayer Then
						Row.BG = LibLorbetoControls.CustomControls.clr_GridHightlightBG
					Else
						Cell.FG = LapColour

						' The off-track highlight applies only to cars at zero or positive
						' distance; a car at negative distance keeps its lap colour.
						If Distance >= 0 AndAlso Driver.IsOrWasOfftrack Then
							Cell.BG = clr_OffTrack
							Cell.FG = Color.Black
						End If
					End If

				'Distance.
				Cell = Row.AddCell(Math.Round(Distance, 0))
					Cell.Alignment = LibLorbetoControls.CustomControls.CellAlignment.hCentre
					If Driver.IsPlayer Then
						Cell.BG = clr_PlayerDriverListBG
					ElseIf cGlobals.Player.TrackSurface = TrackSurfaces.OnTrack AndAlso Distance > -10 And Distance < 10 Then
						Cell.BG = clr_ProxBG
						Cell.FG = Color.Black
					End If

				' Pit dimming runs after all colours are set, so it darkens whatever FG each cell
				' ended with: by 60 when approaching the pits and by 80 in the stall.
				For Each C As LibLorbetoControls.CustomControls.clsCell In Row.Cells
					If Driver.TrackSurface = TrackSurfaces.AproachingPits Then
						C.FG = cColours.modColours.Darken(C.FG, 60)
					ElseIf Driver.TrackSurface = TrackSurfaces.InPitStall Then
						C.FG = cColours.modColours.Darken(C.FG, 80)
					End If
				Next

				fAlerts.AddRow(Row)
			End If
		Next

		fAlerts.DrawGrid()
	End Sub

	Sub UpdateSpeedLimit()
		fSpeed.Update()
	End Sub

	''' <summary>
	''' Among other competitors at distances from 0 to 1000, collects those driving and either off
	''' track or slower than 45 (unless approaching the pits), and passes the nearest one's distance
	''' and speed to the warning form.
	''' </summary>
	Sub UpdateYellow()
		Dim showyellow As Boolean
		Dim Prox As clsCollection(Of clsDriver)
		Dim show As Boolean
		Dim Distance As Single

		Try
			showyellow = False
			Prox = New clsCollection(Of clsDriver)
			Dim ProxDriverIndex As Integer = -1
			' Starting above the 1000 limit means the first qualifying car always becomes the
			' closest.
			Dim ProxDist As Single = 1001

			'if player isnt racing then dont show yellow.
			If Not cGlobals.PlayerIsDriving Then
				showyellow = False
			ElseIf cGlobals.PlayerSpeedKPHorMPH < 30 Then
				showyellow = False
			ElseIf cGlobals.Telem.IsReplayPlaying.Value AndAlso cGlobals.Telem.ReplayPlaySpeed.Value <> 1 Then
				showyellow = False
			Else

				For Each Driver As clsDriver In cDriverInfo
					If Driver.IsOtherCompetitor Then
						Distance = Driver.DistanceFromPlayerMorY

						'only consider cars between 0 and 1000 away.
						If (Distance > 0 And Distance < 1000) Then
							show = False

							'add the driver if he is off track, or slow and not approaching the pits
							If Driver.IsDriving Then
								If Driver.IsOrWasOfftrack = True Then show = True
								If Driver.EstimatedSpeedKMHorMPH < 45 AndAlso Driver.TrackSurface <> iRacingSdkWrapper.TrackSurfaces.AproachingPits Then show = True
							End If

							If show Then
								Prox.Add(Driver)

								'remember the index of the closest driver.
								If Distance < ProxDist Then
									ProxDist = Distance
									' The index is the collection count right after the add, i.e.
									' the new driver's position as ByIndex reads it. Example: cars
									' at 300 then 150 qualify; the first gives ProxDist 300 and
									' index 1, the second gives ProxDist 150 and index 2, so the
									' warning shows 150.
									ProxDriverIndex = Prox.Count
								End If
							End If
						End If
					End If
				Next

				' Requires a recorded closest driver whose index lies within the collection before
				' the warning is shown.
				If Prox.Count > 0 And ProxDriverIndex > 0 AndAlso ProxDriverIndex <= Prox.Count Then
					showyellow = True
				End If
			End If

			If showyellow Then
				' The figures are refreshed on every call, while bringing the form forward is
				' throttled below.
				fWarning.UpdateForm(CInt(ProxDist), CInt(Prox.ByIndex(ProxDriverIndex).EstimatedSpeedKMHorMPH))

				'only show the warning again if it hasnt been shown in the last 2 seconds
				Dim smalltimespan As TimeSpan = Now.Subtract(LastWarningUpdate)

				' Calls within 2 seconds of the last show only update the form; SaveAndHide runs
				' whenever no car qualifies.
				If smalltimespan.TotalSeconds >= 2 Then
					fWarning.ShowAndRestore()
					LastWarningUpdate = Now
				End If
			Else
				fWarning.SaveAndHide()
			End If
		Catch ex As Exception
			cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
		End Try
	End Sub

	''' <summary>
	''' Rebuilds the debug grid on each call with position, name and distance moved this tick for
	''' competitors whose RPM is above zero.
	''' </summary>
	Sub UpdateDebug()
		Dim Row As LibLorbetoControls.CustomControls.clsRow

		fDebug.ClearRows()

		For Each Driver As clsDriver In cDriverInfo
			If Driver.IsCompetitor And Driver.RPM > 0 Then
				Row = New LibLorbetoControls.CustomControls.clsRow
				Row.AddCell(Driver.RacePos)
				Row.AddCell(Driver.UserName)
				Row.AddCell(Driver.DistTravelledThisTickMorY)

				fDebug.AddRow(Row)
			End If
		Next

		fDebug.DrawGrid()
	End Sub

	Sub ShowSpeedLimit()
		fSpeed.Show()
	End Sub

	Sub showYellow()
		fWarning.ShowAndRestore()
	End Sub

	''' <summary>
	''' Hides the windows directly or through their own hide-if-visible helpers, rather than through
	''' SaveAndHide.
	''' </summary>
	Sub HideVisible()
		If fWarning.Visible Then fWarning.Visible = False
		fSpeed.HideVisible()
		If fTrack.Visible Then fTrack.Visible = False
		If fPlayer.Visible Then fPlayer.Visible = False
		fTiming.HideIfVisible()
		fRelative.HideIfVisible()
		fEntries.HideIfVisible()
		fShiftLights.HideIfVisible()
		If fDebug.Visible Then fDebug.Visible = False
		If fAlerts.Visible Then fAlerts.Visible = False
		If fYAML.Visible Then fYAML.Visible = False
	End Sub

	''' <summary>
	''' Empties the rows of each collection window and logs any error; UpdateTrack and UpdatePlayer
	''' add a fresh row whenever their list has no rows, which is how they recover after a clear.
	''' </summary>
	Sub Clear()
		Try
			For Each f As frmWindow In colWindows
				f.ClearRows()
			Next

		Catch ex As Exception
			cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
		End Try
	End Sub

	''' <summary>
	''' Keeps the event grid at two reused rows: the first call adds them, and later calls clear
	''' their cells and refill them, so the grid never grows.
	''' </summary>
	Sub UpdateTrack()
		Dim telem As iRacingSdkWrapper.TelemetryInfo = cGlobals.Telem
		Dim Row As LibLorbetoControls.CustomControls.clsRow

		If fTrack.List1.Count = 0 Then
			Row = New LibLorbetoControls.CustomControls.clsRow
			fTrack.AddRow(Row)
		Else
			Row = fTrack.List1.Row(0)
			Row.Cells.Clear()
		End If

		Row.AddCell(cText.SentenceCase(cWeekendInfo.TrackName.Trim) & " (" & cWeekendInfo.TrackCountry & ")")
		Row.AddCell(cWeekendInfo.TrackLength & cWeekendInfo.TrackMeasure)
		Row.AddCell("Turns: " & cWeekendInfo.TrackNumTurns)
		Row.AddCell("Temp: " & Math.Round(telem.TrackTemp.Value, 1))
		Row.AddCell("Wind: " & cWeekendInfo.WindSpeed)

		' Count is checked after the first row exists, so a count of 1 means the second row is
		' still missing.
		If fTrack.List1.Count = 1 Then
			Row = New LibLorbetoControls.CustomControls.clsRow
			fTrack.AddRow(Row)
		Else
			Row = fTrack.List1.Row(1)
			Row.Cells.Clear()
		End If

		Row.AddCell("Session: " & cSessionInfo.CurrentSession.SessionTypeName)
		Row.AddCell("SOF: " & cDriverInfo.StrengthOfField())

		' Remaining time is shown only when it is strictly between -1 and 32000; otherwise an
		' empty cell keeps the column in place.
		If cGlobals.Telem.SessionTimeRemain.Value > -1 And cGlobals.Telem.SessionTimeRemain.Value < 32000 Then
			Row.AddCell("Left: " & SecondsToMMSS(cGlobals.Telem.SessionTimeRemain.Value))
		Else
			Row.AddCell("")
		End If

		Row.AddCell("Local Time: " & Now.TimeOfDay.Hours & ":" & Format(Now.TimeOfDay.Minutes, "00"))

		If cWeekendInfo.StandingStart Then
			Row.AddCell("Pace Lap: N")
		Else
			Row.AddCell("Pace Lap: Y")
		End If

		fTrack.DrawGrid()
	End Sub

	''' <summary>
	''' Fills one reused row with speed, fuel left, fuel used last lap and this lap, estimated laps
	''' of fuel, session remaining and incidents.
	''' </summary>
	Sub UpdatePlayer()
		Dim telem As iRacingSdkWrapper.TelemetryInfo = cGlobals.Telem

		Dim Row As LibLorbetoControls.CustomControls.clsRow

		If fPlayer.List1.Count = 0 Then
			Row = New LibLorbetoControls.CustomControls.clsRow
			fPlayer.AddRow(Row)
		Else
			Row = fPlayer.List1.Row(0)
			Row.Cells.Clear()
		End If

		Dim Cell As LibLorbetoControls.CustomControls.clsCell
		Dim Speed As Single = cGlobals.PlayerSpeedKPHorMPH
		Dim FuelLevel As Single = telem.FuelLevel.Value


		Row.AddCell(Math.Round(Speed, 2))
		Cell = Row.AddCell(Math.Round(FuelLevel, 2) & "L")
		If FuelLevel < 10 Then
			Cell.FG = clr_LowFuelFG
			Cell.BG = clr_LowFuelBG
		End If

		' The five cells are added empty first, so their columns match the header whichever
		' branches fill them below.
		Dim c1 As LibLorbetoControls.CustomControls.clsCell = Row.AddCell("")
		Dim c2 As LibLorbetoControls.CustomControls.clsCell = Row.AddCell("")
		Dim c3 As LibLorbetoControls.CustomControls.clsCell = Row.AddCell("")
		Dim c4 As LibLorbetoControls.CustomControls.clsCell = Row.AddCell("")
		Dim c5 As LibLorbetoControls.CustomControls.clsCell = Row.AddCell("")

		Dim s As String

		If Metric Then
			s = "L"
		Else
			s = "G"
		End If

		If cGlobals.Player.FuelUsedThisLap > 0 Then
			c2.Text = Math.Round(cGlobals.Player.FuelUsedThisLap, 2) & s
		Else
			c2.Text = "-"
		End If

		Dim TotalFuelLaps As Single

		' Without a previous lap's fuel figure there is nothing to divide by, so both cells show a
		' dash.
		If cGlobals.Player.FuelUsedPrevLap > 0 Then
			c1.Text = Math.Round(cGlobals.Player.FuelUsedPrevLap, 2) & s
			' Laps of fuel equals fuel left divided by fuel used last lap, to one decimal.
			' Example: 20 left and 2.5 used gives 8 laps, shown as low when 10 laps remain. If
			' laps remaining is outside the range -1 to 500, the cell is low only below 3.
			TotalFuelLaps = Math.Round(FuelLevel / cGlobals.Player.FuelUsedPrevLap, 1)
			c3.Text = TotalFuelLaps & " laps"

			If cGlobals.Telem.SessionLapsRemain.Value > -1 And cGlobals.Telem.SessionLapsRemain.Value < 500 Then

				If TotalFuelLaps < cGlobals.Telem.SessionLapsRemain.Value Then
					c3.FG = clr_LowFuelFG
					c3.BG = clr_LowFuelBG
				End If
			ElseIf TotalFuelLaps < 3 Then
				c3.FG = clr_LowFuelFG
				c3.BG = clr_LowFuelBG
			End If
		Else
			c1.Text = "-"
			c3.Text = "-"
		End If

		c5.Text = cGlobals.Player.CurDriverIncidentCount

		'Left
		If cGlobals.Telem.SessionLapsRemain.Value > -1 And cGlobals.Telem.SessionLapsRemain.Value < 500 Then
			c4.Text = cGlobals.Telem.SessionLapsRemain.Value & " laps"
		ElseIf cGlobals.Telem.SessionTimeRemain.Value > -1 And cGlobals.Telem.SessionTimeRemain.Value < 30000 Then
			c4.Text = SecondsToMMSS(cGlobals.Telem.SessionTimeRemain.Value)
		End If

		fPlayer.DrawGrid()
	End Sub

	Private Sub UpdateRelative()
		fRelative.UpdateList()
	End Sub

	Private Sub UpdateEntries()
		fEntries.UpdateList()
	End Sub

	''' <summary>
	''' Saves and hides the collection windows, then the warning and YAML forms; any exception is
	''' swallowed, so a failure silently stops the remaining calls.
	''' </summary>
	Sub SaveAndHide()
		Try
			For Each c As frmWindow In colWindows
				c.SaveAndHide()
			Next

			fWarning.SaveAndHide()
			fYAML.SaveAndHide()

		Catch
		End Try
	End Sub

	''' <summary>
	''' Clears all grids first, so the windows shown next start empty until their update runs.
	''' </summary>
	Sub ShowActive()
		Clear()
		If UseRelativeForm Then ShowRelative()
		If UseEntriesForm Then ShowEntries()
		If UsePlayerForm Then ShowPlayer()
		If UseTrackForm Then ShowTrack()
		If UseDebugForm Then ShowDebug()
		If UseYamlForm Then ShowYaml()
	End Sub

	''' <summary>
	''' Sets the fore colour of each listed subitem index; an index beyond the item's subitems
	''' throws.
	''' </summary>
	Private Sub SetSubitemsForecolour(ByVal LI As ListViewItem, ByVal NewColor As Color, ByVal ParamArray Cols() As Integer)

		For Each c As Integer In Cols
			LI.SubItems(c).ForeColor = NewColor
		Next
	End Sub


	Sub ShowDebug()

		fDebug.ShowAndRestore()
	End Sub

	Sub HideDebug()
		fDebug.SaveAndHide()
	End Sub

	Sub ShowPlayer()

		fPlayer.ShowAndRestore()
	End Sub

	Sub HidePlayer()
		fPlayer.SaveAndHide()
	End Sub

	Sub ShowTrack()
		fTrack.ShowAndRestore()
	End Sub

	Sub HideTrack()
		fTrack.SaveAndHide()
	End Sub

	Sub ShowYaml()
	End Sub

	Sub HideYaml()
		fYAML.SaveAndHide()
	End Sub

	Sub ShowAlerts()
		fAlerts.ShowAndRestore()
	End Sub

	Sub HideAlerts()
		fAlerts.SaveAndHide()
	End Sub

	Sub ShowTiming()
		fTiming.ShowAndRestore()
	End Sub

	Sub HideTiming()
		fTiming.SaveAndHide()
	End Sub

	Sub ShowShiftLights()
		fShiftLights.ShowAndRestore()
	End Sub

	Sub HideShiftLights()
		fShiftLights.SaveAndHide()
	End Sub

	Sub ShowRelative()
		fRelative.ShowAndRestore()
	End Sub

	Sub HideRelative()
		fRelative.SaveAndHide()
	End Sub

	Sub ShowEntries()
		fEntries.ShowAndRestore()
	End Sub

	Sub HideEntries()
		fEntries.Hide()
	End Sub

	''' <summary>
	''' Rebuilds the YAML grid with one light grey row per line, splitting on line feed only, so any
	''' carriage return stays at the end of each line.
	''' </summary>
	Sub UpdateYAML()
		Dim Split() As String

		Split = cSessionInfo.RawYaml.Split(ControlChars.Lf)

		fYAML.ClearRows()
		Dim Row As LibLorbetoControls.CustomControls.clsRow

		For Each Line As String In Split
			Row = New LibLorbetoControls.CustomControls.clsRow
			Row.AddCell(Line)
			Row.FG = Color.LightGray
			fYAML.AddRow(Row)
		Next
		fYAML.DrawGrid()
	End Sub

	Sub UpdateAll()
		Dim HideAll As Boolean

		' Any call while BusyCount is non-zero returns without drawing anything.
		If BusyCount > 0 Then
			Exit Sub
		Else
			BusyCount += 1


			Try
				' Player windows are hidden when the player is not driving, except in replay mode,
				' which always shows them.
				If Not cGlobals.PlayerIsDriving Then HideAll = True

				If cWeekendInfo.SimMode = "replay" Then HideAll = False

				If HideAll Then
					HideRelative()
					HidePlayer()
					HideAlerts()
					HideTiming()
					HideShiftLights()
					fSpeed.Hide()
					fWarning.SaveAndHide()
				Else
					'sets the speed limit
					If UsePitSpeedForm Then UpdateSpeedLimit()
					If UseHazardForm Then UpdateYellow()

					If UseRelativeForm Then
						ShowRelative()
						UpdateRelative()
					End If

					If UsePlayerForm Then
						ShowPlayer()
						UpdatePlayer()
					End If

					If UseAlertsBar Then
						ShowAlerts()
						UpdateAlerts()
					End If

					If UseTiming Then
						' In non-race sessions the timing window is hidden even when enabled.
						If cSessionInfo.CurrentSession.Type = SessionType.Race Then
							ShowTiming()
							UpdateTiming()
						Else
							HideTiming()
						End If
					End If

					If UseShiftLights Then
						ShowShiftLights()
						UpdateShiftLights()
					End If
				End If


				' The track, debug and entries windows are updated whether or not HideAll is set.
				If UseTrackForm Then
					ShowTrack()
					UpdateTrack()
				End If

				If UseDebugForm Then
					ShowDebug()
					UpdateDebug()
				End If

				If UseEntriesForm Then
					ShowEntries()
					UpdateEntries()
				End If

			Catch ex As Exception
				cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod)
			End Try

			' Reached after the Catch as well, so one failing update never blocks later calls.
			BusyCount = 0

		End If
	End Sub

	Private Sub clsDraw_ResetConnection() Handles Me.ResetConnection

	End Sub
End Class
