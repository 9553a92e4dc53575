' Parses one session block of a session YAML document into text fields and a collection of per-car
' result positions keyed by car index. ReadFromYaml cuts out the results positions block and
' passes it to ExtractPositions. It then cuts out the fastest-lap block for ExtractFastestLap and
' finally reads the remaining lines as key: value pairs. ExtractPositions also copies each car's
' best lap and estimated lap time into the shared cDriverInfo store. Qualifying places are copied
' from finishing positions only once the session type is known. Lookups by car index give a blank
' position or -1 when the car is absent.
Imports LibLorbetoWin.Globals

Public Class clsSession
    Implements System.Collections.IEnumerable, IEnumerable(Of clsPosition)

    ''' <summary>
    ''' Keyed by car index as text, with one entry per car in the results. ExtractPositions clears
    ''' and refills it on every read, and enumerating the session walks it.
    ''' </summary>
    Private colStartingPositions As New LibLorbeto.clsCollection(Of clsPosition)
    Public Type As SessionType
    ''' <summary>
    ''' Stays -1 until ReadFromYaml sets it from the first line of the block.
    ''' </summary>
    Public SessionNum As Integer = -1

    ''' <summary>
    ''' These and the other session fields hold the trimmed text after the key, without parsing.
    ''' </summary>
    Public SessionLaps, SessionTime, SessionNumLapsToAvg As String
    Public SessionTypeName As String = ""
    Public SessionTrackRubberState As String
    Public SessionName As String = ""
    Public SessionSubType As String
    Public SessionSkipped, SessionRunGroupsUsed As String

    Public FastestLapCarIdx, FastestLap, FastestLaptime As String

    Public ResultsAverageLapTime As String
    Public ResultsNumCautionFlags As String
    Public ResultsNumCautionLaps As String
    Public ResultsNumLeadChanges As String
    Public ResultsLapsComplete As String
    Public ResultsOfficial As String

    ''' <summary>
    ''' Returns the stored position for the car. When the collection is empty or has no entry for
    ''' that index, it returns a new empty clsPosition rather than failing.
    ''' </summary>
    Public Function PositionByCarIDX(ByVal CarIDX As Integer) As clsPosition
        If colStartingPositions.Count > 0 Then
            If colStartingPositions.Contains(CarIDX.ToString) Then
                Return colStartingPositions.ByKey(CarIDX.ToString)
            Else
                Return New clsPosition
            End If
        Else
            Return New clsPosition
        End If
    End Function

    ''' <summary>
    ''' Uses the same lookup as PositionByCarIDX but returns -1 for an absent car. For example, a
    ''' car index missing from the results gives -1 rather than an error.
    ''' </summary>
    Public Function QualiPositionByCarIDX(ByVal CarIDX As Integer) As Integer
        If colStartingPositions.Count > 0 Then
            If colStartingPositions.Contains(CarIDX.ToString) Then
                Return colStartingPositions.ByKey(CarIDX.ToString).QualiPosition
            Else
                Return -1
            End If
        Else
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Returns False only for blank input. Failures in either block extraction are swallowed, so
    ''' the line loop still runs on whatever text remains.
    ''' </summary>
    Public Function ReadFromYaml(ByVal YAML As String) As Boolean
        If String.IsNullOrWhiteSpace(YAML) Then
            Return False
        End If

        Dim arrYaml() As String
        Dim arrValueHeader() As String

        ' Results blocks are cut out first, so the line loop below only sees the session's own
        ' fields. The block runs to the first blank line or its end.
        Dim strYaml As String = cXML.ExtractBetweenTags(YAML, "SessionNum:", vbLf & vbLf)

        Try
            Dim strPositions As String = cXML.ExtractBetweenTags(strYaml, "ResultsPositions:", "ResultsFastestLap:")
            ' This runs before the SessionType line is read, so the qualifying places are set
            ' after the line loop, once Type is known.
            ExtractPositions(strPositions)
            strYaml = Replace(strYaml, strPositions, "")
        Catch ex As Exception

        End Try

        Try
            ' The block runs on through the results summary, which ExtractFastestLap also reads.
            Dim strFastestLap As String = cXML.ExtractBetweenTags(strYaml, "ResultsFastestLap:", vbLf & vbLf)
            ExtractFastestLap(strFastestLap)
            strYaml = Replace(strYaml, strFastestLap, "")
        Catch ex As Exception

        End Try

        arrYaml = Split(strYaml, vbLf)

        ' Val reads the leading numeric text of the first line left after the cut and yields 0
        ' when there is none.
        SessionNum = Val(arrYaml(0))

        For i As Integer = 1 To arrYaml.Length - 1

            ' Only the text between the first and second colon becomes the value. Trim also strips
            ' a trailing carriage return, so CRLF input still matches the keys.
            arrValueHeader = Split(arrYaml(i), ":")
            If arrValueHeader.Length > 1 Then
                arrValueHeader(0) = arrValueHeader(0).Trim
                arrValueHeader(1) = arrValueHeader(1).Trim
                ' Keys must match exactly after trimming, and unknown keys are ignored. The
                ' Results keys repeat those in ExtractFastestLap and match here only when those
                ' lines are still in strYaml, for example after that extraction threw.
                Select Case arrValueHeader(0)
                    Case "SessionLaps"
                        SessionLaps = arrValueHeader(1)
                    Case "SessionTime"
                        SessionTime = arrValueHeader(1)
                    Case "SessionNumLapsToAvg"
                        SessionNumLapsToAvg = arrValueHeader(1)
                    Case "SessionType"
                        SessionTypeName = arrValueHeader(1)
                        ' The checks run in this order, so a name containing both "Qualify" and
                        ' "Race" counts as qualifying. For example, "Lone Qualify" gives Qualy,
                        ' "Open Practice" gives Practice, and a name matching none gives Unknown.
                        If SessionTypeName.Contains("Qualify") Then
                            Type = SessionType.Qualy
                        ElseIf SessionTypeName.Contains("Race") Then
                            Type = SessionType.Race
                        ElseIf SessionTypeName.Contains("Prac") Then
                            Type = SessionType.Practice
                        ElseIf SessionTypeName.Contains("Time") Then
                            Type = SessionType.TimeTrial
                        ElseIf SessionTypeName.Contains("Warm") Then
                            Type = SessionType.Warmup
                        Else
                            Type = SessionType.Unknown
                        End If
                    Case "SessionTrackRubberState"
                        SessionTrackRubberState = arrValueHeader(1)
                    Case "SessionName"
                        SessionName = arrValueHeader(1)
                    Case "SessionSubType"
                        SessionSubType = arrValueHeader(1)
                    Case "SessionSkipped"
                        SessionSkipped = arrValueHeader(1)
                    Case "SessionRunGroupsUsed"
                        SessionRunGroupsUsed = arrValueHeader(1)
                    Case "ResultsAverageLapTime"
                        ResultsAverageLapTime = arrValueHeader(1)
                    Case "ResultsNumCautionFlags"
                        ResultsNumCautionFlags = arrValueHeader(1)
                    Case "ResultsNumCautionLaps"
                        ResultsNumCautionLaps = arrValueHeader(1)
                    Case "ResultsNumLeadChanges"
                        ResultsNumLeadChanges = arrValueHeader(1)
                    Case "ResultsLapsComplete"
                        ResultsLapsComplete = arrValueHeader(1)
                    Case "ResultsOfficial"
                        ResultsOfficial = arrValueHeader(1)
                End Select
            End If
        Next

        ' In a qualifying session the finishing order is the qualifying order, so the car at
        ' Position 3 gets QualiPosition 3. For other types, QualiPosition keeps whatever was set
        ' earlier.
        If Type = SessionType.Qualy Then
            For Each Position As clsPosition In colStartingPositions
                Position.QualiPosition = Position.Position
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads every line of the block as key: value and always returns True. "- CarIdx" matches
    ''' because the list dash stays part of the trimmed key. If several lines carry it, the last one
    ''' wins.
    ''' </summary>
    Private Function ExtractFastestLap(ByVal YAML As String) As Boolean
        Dim arrYaml() As String = Split(YAML, vbLf)
        Dim arrValueHeader() As String
        For iLine As Integer = 0 To arrYaml.Length - 1
            arrValueHeader = Split(arrYaml(iLine), ":")
            If arrValueHeader.Length > 1 Then
                arrValueHeader(0) = arrValueHeader(0).Trim
                arrValueHeader(1) = arrValueHeader(1).Trim
                Select Case arrValueHeader(0)
                    Case "- CarIdx"
                        FastestLapCarIdx = arrValueHeader(1)
                    Case "FastestLap"
                        FastestLap = arrValueHeader(1)
                    Case "FastestTime"
                        FastestLaptime = arrValueHeader(1)
                    Case "ResultsAverageLapTime"
                        ResultsAverageLapTime = arrValueHeader(1)
                    Case "ResultsNumCautionFlags"
                        ResultsNumCautionFlags = arrValueHeader(1)
                    Case "ResultsNumCautionLaps"
                        ResultsNumCautionLaps = arrValueHeader(1)
                    Case "ResultsNumLeadChanges"
                        ResultsNumLeadChanges = arrValueHeader(1)
                    Case "ResultsLapsComplete"
                        ResultsLapsComplete = arrValueHeader(1)
                    Case "ResultsOfficial"
                        ResultsOfficial = arrValueHeader(1)
                End Select
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Each piece after splitting on "- Position" starts with that entry's position number and is
    ''' followed by the car's own lines. Blank pieces are skipped.
    ''' </summary>
    Private Function ExtractPositions(ByVal YAML As String) As Boolean
        colStartingPositions.Clear()
        Dim arrPositions() As String = Split(YAML, "- Position")
        Dim arrDriverLap() As String
        Dim arrValueHeader() As String
        Dim Pos As Integer
        Dim Driver As clsPosition
        For iPos As Integer = 0 To arrPositions.Length - 1
            If Not String.IsNullOrWhiteSpace(arrPositions(iPos)) Then
                arrDriverLap = Split(arrPositions(iPos), vbLf)
                ' The rest of the first line, without its colon, is converted implicitly to
                ' Integer: a piece beginning ": 4" gives 4. Non-numeric text throws out of this
                ' method, and ReadFromYaml's Try catches it.
                Pos = Replace(arrDriverLap(0), ":", "").Trim
                Driver = New clsPosition
                Driver.Position = Pos

                ' On a first read Type still has its default value. A session re-read in place by
                ' clsSessionInfo keeps its earlier Type, so this branch can apply then.
                If Type = SessionType.Qualy Then
                    Driver.QualiPosition = Pos
                End If

                For i As Integer = 1 To arrDriverLap.Length - 1

                    arrValueHeader = Split(arrDriverLap(i), ":")
                    If arrValueHeader.Length > 1 Then
                        arrValueHeader(0) = arrValueHeader(0).Trim
                        arrValueHeader(1) = arrValueHeader(1).Trim
                        ' Each assignment converts the text to the member's type. A value that
                        ' fails conversion is skipped, and only that field keeps its previous
                        ' value.
                        Try

                            Select Case arrValueHeader(0)
                                Case "ClassPosition"
                                    Driver.ClassPosition = arrValueHeader(1)
                                Case "CarIdx"
                                    Driver.CarIdx = arrValueHeader(1)
                                Case "Lap"
                                    Driver.CurrentLap = arrValueHeader(1)
                                Case "Time"
                                    Driver.CurrentTime = arrValueHeader(1)
                                Case "FastestLap"
                                    Driver.FastestLap = arrValueHeader(1)
                                Case "FastestTime"
                                    Driver.FastestTime = arrValueHeader(1)
                                Case "LastTime"
                                    Driver.LastTime = arrValueHeader(1)
                                Case "LapsLed"
                                    Driver.LapsLed = arrValueHeader(1)
                                Case "CarClassEstLapTime"
                                    Driver.CarClassEstLapTime = arrValueHeader(1)
                                Case "LapsComplete"
                                    Driver.LapsComplete = arrValueHeader(1)
                                Case "JokerLapsComplete"
                                    Driver.JokerLapsComplete = arrValueHeader(1)
                                Case "LapsDriven"
                                    Driver.LapsDriven = arrValueHeader(1)
                                Case "Incidents"
                                    Driver.Incidents = arrValueHeader(1)
                                Case "ReasonOutId"
                                    Driver.ReasonOutId = arrValueHeader(1)
                                Case "ReasonOutStr"
                                    Driver.ReasonOutStr = arrValueHeader(1)
                            End Select
                        Catch ex As Exception

                        End Try
                    End If
                Next
                ' The key is the CarIdx read from this piece, which is what PositionByCarIDX and
                ' QualiPositionByCarIDX look up.
                colStartingPositions.Add(Driver, Driver.CarIdx)
            End If
        Next

        ' Runs only after the whole list is built and copies each car's best lap time, best lap
        ' number and class estimate into the driver record for the same car index.
        For Each Driver In colStartingPositions
            With cDriverInfo.DriverByCarIDX(Driver.CarIdx)
                .BestLapTime = Driver.FastestTime
                .BestLapNum = Driver.FastestLap
                .CarClassEstLapTime = Driver.CarClassEstLapTime
            End With
        Next

        Return True
    End Function

    ''' <summary>
    ''' Both enumerators return the positions collection's own enumerator, so For Each over a
    ''' session visits the cars in that collection's order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return colStartingPositions.GetEnumerator
    End Function

    Private Function GetEnumerator1() As System.Collections.Generic.IEnumerator(Of clsPosition) Implements System.Collections.Generic.IEnumerable(Of clsPosition).GetEnumerator
        Return colStartingPositions.GetEnumerator
    End Function

End Class
