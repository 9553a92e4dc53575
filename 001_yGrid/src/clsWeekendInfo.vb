Imports LibLorbetoWin.Globals
Imports LibLorbetoControls.Utilities

''' <summary>
''' Holds one session's weekend metadata as public fields filled by ReadFromYaml. Most values stay
''' as raw text. Only the track length and a few yes/no flags are converted, so callers parse the
''' rest themselves.
''' </summary>
Public Class clsWeekendInfo

    ''' <summary>
    ''' Factor that TrackLengthMY applies to TrackLength: 1000 for a "km" unit, otherwise 1760,
    ''' giving metres or yards. It starts at 1000, so an instance that has not read a TrackLength
    ''' line treats the length as kilometres.
    ''' </summary>
    Dim TrackDistMultiplier As Integer = 1000
    Public TrackName As String
    Public TrackID As String
    ''' <summary>
    ''' Only the leading number of the TrackLength text is kept here. The unit goes to TrackMeasure.
    ''' </summary>
    Public TrackLength As Single
    ''' <summary>
    ''' Unit suffix of the TrackLength value, or the whole value when it holds no space.
    ''' </summary>
    Public TrackMeasure As String
    Public TrackDisplayName As String
    Public TrackDisplayShortName As String
    Public TrackConfigName As String
    Public TrackCity As String
    Public TrackCountry As String
    Public TrackAltitude As String
    Public TrackLatitude As String
    Public TrackLongitude As String
    Public TrackNorthOffset As String
    Public TrackNumTurns As String
    Public TrackPitSpeedLimit As String
    Public TrackType As String
    Public TrackDirection As String
    Public TrackWeatherType As String
    Public TrackSkies As String
    Public TrackSurfaceTemp As String
    Public TrackAirTemp As String
    Public TrackAirPressure As String
    Public TrackWindVel As String
    Public TrackWindDir As String
    Public TrackRelativeHumidity As String
    Public TrackFogLevel As String
    Public TrackCleanup As String
    Public TrackDynamicTrack As String
    Public TrackVersion As String

    Public SeriesID As String
    Public SeasonID As String
    Public SessionID As String
    Public SubSessionID As String
    Public LeagueID As String

    Public Official As String
    Public RaceWeek As String
    Public EventType As String
    Public Category As String
    Public SimMode As String
    Public TeamRacing As String
    Public MinDrivers As String
    Public MaxDrivers As String
    Public DCRuleSet As String
    Public QualifierMustStartRace As String
    Public NumCarClasses As String
    Public NumCarTypes As String
    Public HeatRacing As String
    Public BuildType As String
    Public BuildTarget As String
    Public BuildVersion As String

    Public NumStarters As String
    Public StartingGrid As String
    Public QualifyScoring As String
    Public CourseCautions As String
    ''' <summary>
    ''' Booleans are the only fields converted from text, through ToBool. They stay False until a
    ''' matching line is read.
    ''' </summary>
    Public StandingStart As Boolean
    Public ShortParadeLap As Boolean
    Public Restarts As String
    Public WeatherType As String
    Public Skies As String
    Public WindDirection As String
    Public WindSpeed As String
    Public WeatherTemp As String
    Public RelativeHumidity As String
    Public FogLevel As String
    Public TimeOfDay As String
    Public RaceDate As String
    Public EarthRotationSpeedupFactor As String
    Public Unofficial As Boolean
    Public CommercialMode As Boolean
    Public NightMode As String
    Public IsFixedSetup As Boolean
    Public StrictLapsChecking As Boolean
    Public HasOpenRegistration As Boolean
    Public HardcoreLevel As Boolean
    Public NumJokerLaps As String
    Public IncidentLimit As String
    Public FastRepairsLimit As String
    Public GreenWhiteCheckeredLimit As String

    Public TelemetryDiskFile As String

    ''' <summary>
    ''' NumCarClasses is a String, so the comparison with 1 converts it to a number at run time: "2"
    ''' gives True and "1" gives False. A value that is not numeric raises a conversion error rather
    ''' than returning False.
    ''' </summary>
    Public Function MultiClassRace() As Boolean
        If NumCarClasses > 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The Single product is narrowed to Integer, which rounds instead of truncating. For "5.89
    ''' km", 5.89 * 1000 may come out just under 5890 in single precision but still returns 5890.
    ''' For "2.50 mi", 2.5 * 1760 returns 4400.
    ''' </summary>
    Public Function TrackLengthMY() As Integer
        Return TrackLength * TrackDistMultiplier
    End Function
    ''' <summary>
    ''' Line-by-line key/value reader, not a full YAML parser: indentation is dropped, so a nested
    ''' line whose key matches a field name also sets it. Unknown keys are ignored, a repeated key
    ''' keeps its last value, and fields absent from the text keep whatever they held before, so
    ''' reusing an instance can mix two sessions. It returns False only for empty or whitespace
    ''' input.
    ''' </summary>
    Public Function ReadFromYaml(YAML As String) As Boolean
        If String.IsNullOrWhiteSpace(YAML) Then Return False
        ' The section runs from the "WeekendInfo:" marker up to the first double line feed.
        ' Splitting on vbLf alone leaves a trailing carriage return on CRLF text, which the Trim
        ' calls below remove.
        Dim aLines() As String = Split(cXML.ExtractBetweenTags(YAML, "WeekendInfo:", vbLf & vbLf), vbLf)
        For i = 0 To aLines.Length - 1
            ' The limit of 2 splits only at the first colon, so a value that itself contains
            ' colons, such as "TimeOfDay: 2:00 pm", keeps "2:00 pm" intact.
            Dim a() As String = Split(aLines(i), ":", 2)
            ' Lines with no colon, such as blank or list-only lines, have a single element and are
            ' skipped.
            If a.Length > 1 Then
                a(0) = a(0).Trim
                a(1) = a(1).Trim
                Select Case a(0)
                    Case "TrackName"
                        TrackName = a(1)
                    Case "TrackID"
                        TrackID = a(1)
                    Case "TrackLength"
                        ' Val reads digits up to the first non-numeric character, so "5.89 km"
                        ' gives 5.89. It always uses a period as the decimal separator, whatever
                        ' the machine's culture.
                        TrackLength = Val(a(1))
                        Try
                            ' InStr returns 0 when there is no space, making Mid start at 1. A
                            ' value like "5.89" then becomes its own TrackMeasure, and the
                            ' multiplier falls to 1760. On an exception the unit is cleared but
                            ' the multiplier keeps its previous value.
                            TrackMeasure = Mid(a(1), InStr(a(1), " ") + 1)
                            ' The comparison ignores case, so "KM" and "Km" also select 1000. "mi"
                            ' or any other text selects 1760.
                            If TrackMeasure.ToLower = "km" Then
                                TrackDistMultiplier = 1000
                            Else
                                TrackDistMultiplier = 1760
                            End If
                        Catch ex As Exception
                            TrackMeasure = ""
                        End Try
                    Case "TrackDisplayName"
                        TrackDisplayName = a(1)
                    Case "TrackDisplayShortName"
                        TrackDisplayShortName = a(1)
                    Case "TrackConfigName"
                        TrackConfigName = a(1)
                    Case "TrackCity"
                        TrackCity = a(1)
                    Case "TrackCountry"
                        TrackCountry = a(1)
                    Case "TrackAltitude"
                        TrackAltitude = a(1)
                    Case "TrackLatitude"
                        TrackLatitude = a(1)
                    Case "TrackLongitude"
                        TrackLongitude = a(1)
                    Case "TrackNorthOffset"
                        TrackNorthOffset = a(1)
                    Case "TrackNumTurns"
                        TrackNumTurns = a(1)
                    Case "TrackPitSpeedLimit"
                        TrackPitSpeedLimit = a(1)
                    Case "TrackType"
                        TrackType = a(1)
                    Case "TrackDirection"
                        TrackDirection = a(1)
                    Case "TrackWeatherType"
                        TrackWeatherType = a(1)
                    Case "TrackSkies"
                        TrackSkies = a(1)
                    Case "TrackSurfaceTemp"
                        TrackSurfaceTemp = a(1)
                    Case "TrackAirTemp"
                        TrackAirTemp = a(1)
                    Case "TrackAirPressure"
                        TrackAirPressure = a(1)
                    Case "TrackWindVel"
                        TrackWindVel = a(1)
                    Case "TrackWindDir"
                        TrackWindDir = a(1)
                    Case "TrackRelativeHumidity"
                        TrackRelativeHumidity = a(1)
                    Case "TrackFogLevel"
                        TrackFogLevel = a(1)
                    Case "TrackCleanup"
                        TrackCleanup = a(1)
                    Case "TrackDynamicTrack"
                        TrackDynamicTrack = a(1)
                    Case "TrackVersion"
                        TrackVersion = a(1)
                    Case "SeriesID"
                        SeriesID = a(1)
                    Case "SeasonID"
                        SeasonID = a(1)
                    Case "SessionID"
                        SessionID = a(1)
                    Case "SubSessionID"
                        SubSessionID = a(1)
                    Case "LeagueID"
                        LeagueID = a(1)
                    Case "Official"
                        Official = a(1)
                    Case "RaceWeek"
                        RaceWeek = a(1)
                    Case "EventType"
                        EventType = a(1)
                    Case "Category"
                        Category = a(1)
                    Case "SimMode"
                        SimMode = a(1)
                    Case "TeamRacing"
                        TeamRacing = a(1)
                    Case "MinDrivers"
                        MinDrivers = a(1)
                    Case "MaxDrivers"
                        MaxDrivers = a(1)
                    Case "DCRuleSet"
                        DCRuleSet = a(1)
                    Case "QualifierMustStartRace"
                        QualifierMustStartRace = a(1)
                    Case "NumCarClasses"
                        ' Kept as text; MultiClassRace converts it when asked.
                        NumCarClasses = a(1)
                    Case "NumCarTypes"
                        NumCarTypes = a(1)
                    Case "HeatRacing"
                        HeatRacing = a(1)
                    Case "BuildType"
                        BuildType = a(1)
                    Case "BuildTarget"
                        BuildTarget = a(1)
                    Case "BuildVersion"
                        BuildVersion = a(1)
                    Case "NumStarters"
                        NumStarters = a(1)
                    Case "StartingGrid"
                        StartingGrid = a(1)
                    Case "QualifyScoring"
                        QualifyScoring = a(1)
                    Case "CourseCautions"
                        CourseCautions = a(1)
                    Case "StandingStart"
                        ' Conversion of the flag text is left to ToBool. The result here depends
                        ' entirely on that helper.
                        StandingStart = ToBool(a(1))
                    Case "ShortParadeLap"
                        ShortParadeLap = ToBool(a(1))
                    Case "Restarts"
                        Restarts = a(1)
                    Case "WeatherType"
                        WeatherType = a(1)
                    Case "Skies"
                        Skies = a(1)
                    Case "WindDirection"
                        WindDirection = a(1)
                    Case "WindSpeed"
                        WindSpeed = a(1)
                    Case "WeatherTemp"
                        WeatherTemp = a(1)
                    Case "RelativeHumidity"
                        RelativeHumidity = a(1)
                    Case "FogLevel"
                        FogLevel = a(1)
                    Case "TimeOfDay"
                        TimeOfDay = a(1)
                    ' The input key is "Date" but it is stored in RaceDate. A search for a
                    ' "RaceDate" key in the input will not find it.
                    Case "Date"
                        RaceDate = a(1)
                    Case "EarthRotationSpeedupFactor"
                        EarthRotationSpeedupFactor = a(1)
                    Case "Unofficial"
                        Unofficial = ToBool(a(1))
                    Case "CommercialMode"
                        CommercialMode = ToBool(a(1))
                    Case "NightMode"
                        NightMode = a(1)
                    Case "IsFixedSetup"
                        IsFixedSetup = ToBool(a(1))
                    Case "StrictLapsChecking"
                        StrictLapsChecking = ToBool(a(1))
                    Case "HasOpenRegistration"
                        HasOpenRegistration = ToBool(a(1))
                    Case "HardcoreLevel"
                        HardcoreLevel = ToBool(a(1))
                    Case "NumJokerLaps"
                        NumJokerLaps = a(1)
                    Case "IncidentLimit"
                        IncidentLimit = a(1)
                    Case "FastRepairsLimit"
                        FastRepairsLimit = a(1)
                    Case "GreenWhiteCheckeredLimit"
                        GreenWhiteCheckeredLimit = a(1)
                    ' Stored exactly as given after trimming, with no check that the path exists.
                    Case "TelemetryDiskFile"
                        TelemetryDiskFile = a(1)
                End Select
            End If
        Next
        ' True only means the input was not blank. It is returned even when no WeekendInfo section
        ' or no known key was found, so callers cannot tell whether any field changed.
        Return True
    End Function

End Class
