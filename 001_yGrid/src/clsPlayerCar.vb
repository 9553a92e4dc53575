Imports LibLorbetoWin.Globals

''' <summary>
''' Every value is kept as raw text from the session YAML and is not parsed. A key missing from the
''' YAML leaves its field unchanged.
''' </summary>
Public Class clsPlayerCar
    ''' <summary>
    ''' Each of these fields stays Nothing until a line with its exact key is read, so a caller sees
    ''' Nothing for any key that never appeared in any parsed YAML.
    ''' </summary>
    Public DriverCarIdx As String
    Public DriverUserID As String
    Public PaceCarIdx As String
    Public DriverHeadPosX As String
    Public DriverHeadPosY As String
    Public DriverHeadPosZ As String
    Public DriverCarIdleRPM As String
    Public DriverCarRedLine As String
    Public DriverCarEngCylinderCount As String
    Public DriverCarFuelKgPerLtr As String
    Public DriverCarFuelMaxLtr As String
    Public DriverCarMaxFuelPct As String
    Public DriverCarSLFirstRPM As String
    Public DriverCarSLShiftRPM As String
    Public DriverCarSLLastRPM As String
    Public DriverCarSLBlinkRPM As String
    Public DriverCarVersion As String
    Public DriverPitTrkPct As String
    Public DriverCarEstLapTime As String
    Public CarClassEstLapTime As String
    Public DriverSetupName As String
    Public DriverSetupIsModified As String
    Public DriverSetupLoadTypeName As String
    Public DriverSetupPassedTech As String
    Public DriverIncidentCount As String

    ''' <summary>
    ''' Fills this instance's fields in place from one session YAML string by scanning its
    ''' DriverInfo block line by line.
    ''' </summary>
    Public Function ExtractPlayer(ByVal Yaml As String) As Boolean
        Dim setuparray() As String, strPlayerInfo As String, csplit() As String
        ' Only the lines between "DriverInfo:" and the driver list are read.
        strPlayerInfo = cXML.ExtractBetweenTags(Yaml, "DriverInfo:", "Drivers:")
        ' Splitting on line feeds alone leaves any carriage return at the end of each line, and
        ' the Trim calls below remove it. If the extracted block is empty, the split yields a
        ' single empty line, the loop never runs, and every field keeps its value.
        setuparray = Split(strPlayerInfo, vbLf)

        ' Starts at 1 to skip the rest of the "DriverInfo:" line itself.
        For x = 1 To setuparray.Length - 1
            ' A value that itself holds a colon keeps only the text before it.
            csplit = Split(setuparray(x), ":")
            ' Lines without a colon are ignored.
            If csplit.Length > 1 Then
                ' Trimming lets an indented key match its case label, e.g. the line "
                ' DriverCarIdleRPM: 1500.0" gives key "DriverCarIdleRPM" and value "1500.0".
                csplit(0) = csplit(0).Trim
                ' A line such as "DriverSetupName:" with nothing after the colon trims to an empty
                ' string, so the field is set to empty text rather than left unchanged.
                csplit(1) = csplit(1).Trim
                ' Keys not listed are ignored. A repeated key keeps its last value.
                Select Case csplit(0)
                    ' Indentation is gone after trimming, so a key is matched by its name alone,
                    ' whatever nesting level it sits at inside the block.
                    Case "DriverCarIdx"
                        DriverCarIdx = csplit(1)
                    Case "DriverUserID"
                        DriverUserID = csplit(1)
                    Case "PaceCarIdx"
                        PaceCarIdx = csplit(1)
                    Case "DriverHeadPosX"
                        DriverHeadPosX = csplit(1)
                    Case "DriverHeadPosY"
                        DriverHeadPosY = csplit(1)
                    Case "DriverHeadPosZ"
                        DriverHeadPosZ = csplit(1)
                    Case "DriverCarIdleRPM"
                        DriverCarIdleRPM = csplit(1)
                    Case "DriverCarRedLine"
                        DriverCarRedLine = csplit(1)
                    Case "DriverCarEngCylinderCount"
                        DriverCarEngCylinderCount = csplit(1)
                    Case "DriverCarFuelKgPerLtr"
                        DriverCarFuelKgPerLtr = csplit(1)
                    Case "DriverCarFuelMaxLtr"
                        DriverCarFuelMaxLtr = csplit(1)
                    Case "DriverCarMaxFuelPct"
                        DriverCarMaxFuelPct = csplit(1)
                    Case "DriverCarSLFirstRPM"
                        DriverCarSLFirstRPM = csplit(1)
                    Case "DriverCarSLShiftRPM"
                        DriverCarSLShiftRPM = csplit(1)
                    Case "DriverCarSLLastRPM"
                        DriverCarSLLastRPM = csplit(1)
                    Case "DriverCarSLBlinkRPM"
                        DriverCarSLBlinkRPM = csplit(1)
                    Case "DriverCarVersion"
                        DriverCarVersion = csplit(1)
                    Case "DriverPitTrkPct"
                        DriverPitTrkPct = csplit(1)
                    Case "DriverCarEstLapTime"
                        DriverCarEstLapTime = csplit(1)
                    Case "CarClassEstLapTime"
                        CarClassEstLapTime = csplit(1)
                    Case "DriverSetupName"
                        DriverSetupName = csplit(1)
                    Case "DriverSetupIsModified"
                        DriverSetupIsModified = csplit(1)
                    Case "DriverSetupLoadTypeName"
                        DriverSetupLoadTypeName = csplit(1)
                    Case "DriverSetupPassedTech"
                        DriverSetupPassedTech = csplit(1)
                    Case "DriverIncidentCount"
                        DriverIncidentCount = csplit(1)
                End Select
            End If
        Next
        ' Returns True on every path that finishes, including when the block is missing or no
        ' listed key is found, so the result cannot signal an empty parse and callers must check
        ' the fields instead.
        Return True
    End Function
End Class
