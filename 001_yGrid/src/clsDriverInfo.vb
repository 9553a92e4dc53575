' Keeps the session's drivers keyed by car index, with a second lookup from user id to car index,
' and refreshes them from session YAML and live telemetry. ReadFromYaml creates or updates drivers
' and fills the user-id lookup, and ApplySessionInfo then sets starting positions. ApplyTelemetry
' copies each car's telemetry, derives per-tick speed, gap and total distance, then rebuilds the
' Grid array in race order. Lookups that throw return a new blank clsDriver instead of failing.
Imports LibLorbetoWin.Globals

Public Class clsDriverInfo
    Implements IEnumerable(Of clsDriver)

    ''' <summary>
    ''' Keyed by the car index as a string, the same key that DriverByCarIDX uses.
    ''' </summary>
    Private colDrivers As New LibLorbeto.clsCollection(Of clsDriver)
    ''' <summary>
    ''' Maps a user id string to the car index that keys colDrivers.
    ''' </summary>
    Private colUserIDLookup As New LibLorbeto.clsCollection(Of Integer)

    ''' <summary>
    ''' Starts as two empty slots; CalcRaceOrder replaces it with one entry per driver.
    ''' </summary>
    Public Grid As clsDriver() = New clsDriver(1) {}
    ''' <summary>
    ''' Grid is not cleared here and keeps the old drivers until the next CalcRaceOrder.
    ''' </summary>
    Public Sub Clear()
        Call colDrivers.Clear()
        Call colUserIDLookup.Clear()
    End Sub
    Public Sub ApplySessionInfo()
        Call SetStartingPositions()
    End Sub
    Public Function Player() As clsDriver
        Return DriverByCarIDX(PlayerCar.DriverCarIdx)
    End Function
    ''' <summary>
    ''' Order matters: speeds use the TrackPercent just copied from telemetry, and the sort runs
    ''' last so it sees this tick's values.
    ''' </summary>
    Public Sub ApplyTelemetry()
        Call TelemetryToDrivers()
        Call CalculateSpeeds()
        Call CalcRaceOrder()
    End Sub
    Private Function CalculateSpeeds() As Boolean
        Dim IsReplayPlaying = cGlobals.Telem.IsReplayPlaying.Value
        Dim ReplaySpeed = cGlobals.Telem.ReplayPlaySpeed.Value
        ' At 60 updates per second this is about 0.0167 seconds.
        Dim SecPerTick As Single = 1 / UpdatesPerSecond
        Dim TrackLenMY As Integer = cWeekendInfo.TrackLengthMY
        Dim TrackSecsPerM As Single = 42
        Dim cnum As Integer
        Dim DriverCnum As Integer
        For Each CurDriver As clsDriver In colDrivers
            cnum = CurDriver.CarNumber
            If cnum = DebugCarNum Then 'Debug
            End If

            ' This holds only below 0.2 updates per second, and it skips speed, gap and
            ' distance-from-player for every driver.
            If SecPerTick > 5 Then
                CurDriver.PercentTrackCoveredThisTick = 0
            Else

                ' A track percent of -1 means the car has no lap position, so no distance is
                ' counted.
                If CurDriver.TrackPercent = -1 Then
                    CurDriver.PercentTrackCoveredThisTick = 0

                ElseIf CurDriver.PrevTrackPercent = CurDriver.TrackPercent Then
                    CurDriver.PercentTrackCoveredThisTick = 0

                ElseIf CurDriver.PrevTrackPercent > CurDriver.TrackPercent Then
                    ' The car crossed the line since the last tick. Example: from 0.95 to 0.03 gives
                    ' 1 - (0.95 - 0.03) = 0.08 of a lap.
                    CurDriver.PercentTrackCoveredThisTick = 1 - (CurDriver.PrevTrackPercent - CurDriver.TrackPercent)

                Else
                    ' Normal forward movement, for example 0.40 to 0.45 gives 0.05 of a lap.
                    CurDriver.PercentTrackCoveredThisTick = CurDriver.TrackPercent - CurDriver.PrevTrackPercent

                End If

                ' For example a 5000 track length times 0.05 gives 250.
                CurDriver.DistTravelledThisTickMorY = TrackLenMY * CurDriver.PercentTrackCoveredThisTick
                CurDriver.PrevEstimatedSpeed = CurDriver.EstimatedSpeedKMHorMPH

                ' In a replay at any speed other than normal, the estimate is zeroed.
                If IsReplayPlaying And ReplaySpeed <> 1 Then
                    CurDriver.EstimatedSpeedKMHorMPH = 0
                Else

                    ' Distance per tick is scaled to distance per hour, then divided by 1000; at
                    ' 60 updates per second, 0.5 per tick gives 216000 times 0.5 over 1000, or
                    ' 108.0.
                    Dim CalcEstSpeed As Single = (3600 / SecPerTick) * CurDriver.DistTravelledThisTickMorY / 1000
                    DriverCnum = CurDriver.CarNumber
                    If DriverCnum = DebugCarNum Then  'Debug
                    End If
                    If cGlobals.Telem.IsReplayPlaying.Value And cGlobals.Telem.ReplayPlaySpeed.Value = 0 Then
                        CurDriver.EstimatedSpeedKMHorMPH = CurDriver.PrevEstimatedSpeed

                    ElseIf CalcEstSpeed > 600 Then
                        CurDriver.EstimatedSpeedKMHorMPH = CurDriver.PrevEstimatedSpeed
                    Else
                        CurDriver.EstimatedSpeedKMHorMPH = Math.Round(CalcEstSpeed, 1)
                    End If
                End If
                ' The gap uses the distance stored on the previous tick, before it is refreshed
                ' below, so it trails by one tick.
                Dim CurrentGap As Single = CurDriver.DistanceFromPlayerMorY
                CurDriver.Gap = CurrentGap / TrackSecsPerM
                If Not CurDriver.IsPlayer Then
                    CurDriver.DistanceFromPlayerMorY = CurDriver.DistanceFromDriver(PlayerCar.DriverCarIdx)
                Else
                    CurDriver.DistanceFromPlayerMorY = 0.0#
                End If
            End If

            ' Total distance is kept only in races and runs even when the per-tick block above was
            ' skipped.
            If cSessionInfo.CurrentSession.Type <> SessionType.Race Then
                CurDriver.TotalDistanceKorM = 0
            Else
                ' For example 3 laps completed on a track length of 4.0 at 0.5 of a lap gives 3
                ' times 4.0 plus 2.0, or 14.0.
                CurDriver.TotalDistanceKorM = CurDriver.LapsCompleted * cWeekendInfo.TrackLength + (CurDriver.TrackPercent * cWeekendInfo.TrackLength)
            End If
        Next
        Return True

    End Function

    ''' <summary>
    ''' Takes the grid slot from the current session, falls back to the qualifying result, and
    ''' otherwise marks the start as unknown with -1.
    ''' </summary>
    Private Function SetStartingPositions() As Boolean
        For Each curDriver As clsDriver In colDrivers
            ' Competitors get this -1 overwritten below, so it lasts only for non-competitors.
            If cSessionInfo.CurrentSession.SessionTypeName = "" Then
                curDriver.StartingPosition = -1
            End If

            If curDriver.IsCompetitor Then
                Dim currentGridPos As Integer = cSessionInfo.CurrentSession.PositionByCarIDX(curDriver.CarIDX).Position
                ' Position is held as text; its default "-1" lands in this fallback.
                If currentGridPos <= 0 Then
                    If cSessionInfo.QualySession.PositionByCarIDX(curDriver.CarIDX).QualiPosition > 0 Then
                        curDriver.StartingPosition = cSessionInfo.QualySession.PositionByCarIDX(curDriver.CarIDX).QualiPosition
                    Else
                        curDriver.StartingPosition = -1
                    End If
                Else
                    curDriver.StartingPosition = currentGridPos
                End If
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Any exception stops the pass and returns False, so drivers not yet reached keep their
    ''' previous values.
    ''' </summary>
    Private Function TelemetryToDrivers() As Boolean
        Try
            Dim cTelem = cGlobals.Telem
            Dim curIdx As Integer
            cGlobals.PlayerCarIDX = cTelem.PlayerCarIdx.Value

            ' Enumerates the global cDriverInfo instance, not necessarily Me.
            For Each qDriver As clsDriver In cDriverInfo
                curIdx = qDriver.CarIDX
                qDriver.RacePos = cTelem.CarIdxPosition.Value(curIdx)
                If qDriver.CarNumber = DebugCarNum Then 'debug
                End If
                If qDriver.IsPlayer Then
                    qDriver.CurDriverIncidentCount = cTelem.PlayerCarDriverIncidentCount.Value
                Else
                    ' If the session lookup throws, the driver keeps its last incident count.
                    Try
                        qDriver.CurDriverIncidentCount = cSessionInfo.CurrentSession.PositionByCarIDX(qDriver.CarIDX).Incidents
                    Catch ex As Exception
                    End Try
                End If


                qDriver.Lap = cTelem.CarIdxLap.Value(curIdx)
                qDriver.TrackSurface = cTelem.CarIdxTrackSurface.Value(curIdx)
                qDriver.OnPitRoad = cTelem.CarIdxOnPitRoad.Value(curIdx)
                qDriver.CurrentGear = cTelem.CarIdxGear.Value(curIdx)
                qDriver.EstTime = cTelem.CarIdxEstTime.Value(curIdx)
                qDriver.F2Time = cTelem.CarIdxF2Time.Value(curIdx)
                qDriver.LapsCompleted = cTelem.CarIdxLapCompleted.Value(curIdx)
                qDriver.ClassPosition = cTelem.CarIdxClassPosition.Value(curIdx)
                qDriver.TrackPercent = cTelem.CarIdxLapDistPct.Value(curIdx)
                qDriver.FastRepairsUsed = cTelem.CarIdxFastRepairsUsed.Value(curIdx)
                If qDriver.CarNumber = DebugCarNum Then 'debug
                End If
                qDriver.RPM = cTelem.CarIdxRPM.Value(curIdx)
                qDriver.SteerAngle = cTelem.CarIdxSteer.Value(curIdx)
                qDriver.LastLapTime = cTelem.CarIdxLastLapTime.Value(curIdx)
                qDriver.BestLapNum = cTelem.CarIdxBestLapNum.Value(curIdx)
                qDriver.BestLapTime = cTelem.CarIdxBestLapTime.Value(curIdx)
                cGlobals.CompareToLowest(qDriver.CarNumber, qDriver.BestLapTime)
            Next
            Return True
        Catch ex As Exception
            Return False

        End Try

    End Function
    ''' <summary>
    ''' The key is the car index as text, matching how ReadFromYaml adds drivers.
    ''' </summary>
    Public Function DriverByCarIDX(ByVal CarIDX As Integer) As clsDriver
        Try
            Return colDrivers.ByKey(CarIDX.ToString)
        Catch ex As Exception
            Return New clsDriver
        End Try
    End Function

    Public Function CalcRaceOrder() As Boolean
        ' ByIndex is 1-based, so index i goes into slot i - 1.
        Grid = New clsDriver(Me.colDrivers.Count - 1) {}
        For i = 1 To Me.colDrivers.Count
            Grid(i - 1) = Me.colDrivers.ByIndex(i)
        Next
        Array.Sort(Grid, New DriverComparer.clsRaceOrderSort())
        Dim curDriver As clsDriver
        Dim status = cGlobals.Telem.SessionState.Value
        For i = 0 To Grid.Length - 1
            curDriver = Grid(i)
            ' Drivers with a car index of 0 or below keep the position set from telemetry.
            If curDriver.CarIDX > 0 Then
                ' In any other session state RacePos keeps the value copied in TelemetryToDrivers.
                If EnableGridUpdates And status = iRacingSdkWrapper.SessionStates.Racing Then
                    curDriver.RacePos = i + 1
                ElseIf status = iRacingSdkWrapper.SessionStates.GetInCar Then
                    curDriver.RacePos = curDriver.StartingPosition
                End If
            End If
        Next
        Return True

    End Function

    Public Function DriverByUserID(ByVal UserID As Integer) As clsDriver
        Try
            ' Two steps: user id to car index, then car index to driver.
            Return colDrivers.ByKey(colUserIDLookup(UserID.ToString).ToString)
        Catch ex As Exception
            Return New clsDriver
        End Try
    End Function


    Public Function ReadFromYaml(ByVal YAML As String) As Boolean
        Dim strBefore As String, strDriver As String, strDrivers() As String, strNext As String, DriverID As Integer

        If String.IsNullOrWhiteSpace(YAML) Then Return False
        strBefore = " Drivers:"
        strNext = vbLf & vbLf
        Call PlayerCar.ExtractPlayer(YAML)
        ' Takes the text from " Drivers:" to the first blank line and splits it at each car entry,
        ' so every piece begins with its car index digits.
        strDrivers = Split(cXML.ExtractBetweenTags(YAML, strBefore, strNext), " - CarIdx:")
        DriverID = -1
        Dim NewDriver As clsDriver
        For Each strDriver In strDrivers
            ' Pieces without a user id, such as text before the first car, are skipped.
            If strDriver.Contains("UserID:") Then
                ' Val reads the digits before the first line feed, for example "5" followed by a
                ' newline gives 5.
                DriverID = Val(Left(strDriver, InStr(strDriver, vbLf) - 1))

                If colDrivers.Contains(DriverID.ToString) Then
                    NewDriver = colDrivers.ByID(DriverID)
                Else
                    NewDriver = New clsDriver
                    Call colDrivers.Add(NewDriver, DriverID.ToString)
                End If
                ' Split removed the "CarIdx:" label, so it is put back before the driver parses
                ' its piece.
                Call NewDriver.ReadFromYaml("CarIdx:" & strDriver)
                ' The user id is known only once the driver is parsed; it leads to the car index.
                If Not colUserIDLookup.Contains(NewDriver.UserID.ToString) Then Call colUserIDLookup.Add(DriverID, NewDriver.UserID.ToString)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Integer average iRating of competitors; for example three drivers totalling 5000 give
    ''' 1666.67, which CInt rounds to 1667.
    ''' </summary>
    Public Function StrengthOfField() As Integer
        Dim TotalSOF As Integer, NumCompetitors As Integer
        For Each curDriver As clsDriver In cDriverInfo
            If curDriver.IsCompetitor Then
                TotalSOF += curDriver.IRating
                NumCompetitors += 1
            End If
        Next
        ' Returning early avoids dividing by zero when there are no competitors.
        If NumCompetitors = 0 Or TotalSOF = 0 Then
            Return 0
        Else
            Return CInt(TotalSOF / NumCompetitors)
        End If

    End Function

    ''' <summary>
    ''' Compares total distance with the player's; on a track length of 4.0, a driver at 14.0
    ''' against a player at 11.0 leads by more than 2.0 and is a lap up.
    ''' </summary>
    Public Function GetLapColour(D As clsDriver) As Color
        If cSessionInfo.CurrentSession.Type <> SessionType.Race Then
            Return clr_SameLap
        ElseIf D.TotalDistanceKorM - cGlobals.Player.TotalDistanceKorM > cWeekendInfo.TrackLength / 2 Then
            Return clr_LapUp
        ElseIf cGlobals.Player.TotalDistanceKorM - D.TotalDistanceKorM > cWeekendInfo.TrackLength / 2 Then
            Return clr_LapDown
        Else
            Return clr_SameLap
        End If

    End Function

    ''' <summary>
    ''' Both enumerators hand out the same keyed collection.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return colDrivers.GetEnumerator()
    End Function

    Private Function IEnumerable_GetEnumerator() As IEnumerator(Of clsDriver) Implements IEnumerable(Of clsDriver).GetEnumerator
        Return colDrivers.GetEnumerator()
    End Function
End Class
