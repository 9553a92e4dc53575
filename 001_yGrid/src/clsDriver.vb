Imports LibLorbetoWin.Globals

Public Class clsDriver

    ' Public TelemDataVariables
    Public YellowFlags As Integer = 0
    Public OnPitRoad As Boolean
    Public CurrentGear As Integer
    Public SetupIsModified As Boolean

    ' Private TelemDataVariables
    Private mvarESTTime As Single
    Private mvarCarClassEstLapTime As Single ' This one is from the session info yaml and stays constant for each car class
    Public EstimatedSpeedKMHorMPH As Single
    Public StartingPosition As Integer
    Public PercentTrackCoveredThisTick As Single
    Public DistTravelledThisTickMorY As Single
    Public PrevEstimatedSpeed As Single = 0
    Public Gap As Single = -1
    Public DistanceFromPlayerMorY As Single
    Public ThisLapPos As Integer = -1
    ''' <summary>
    ''' Starts five seconds in the past, so a new driver reports IsOrWasOfftrack as False as
    ''' soon as any time has passed.
    ''' </summary>
    Public LastOfftrack As DateTime = Now.Subtract(New TimeSpan(0, 0, OfftrackSecondsHeld))
    Private mvarTrackSurface As iRacingSdkWrapper.TrackSurfaces
    Private mvarTrackPercent As Single
    Private mvarPrevTrackPercent As Single
    Public Deleted As Boolean = False

    ' Internal
    Private mvarPos As Integer = -1
    Private mvarPosPrevLap As Integer = -1
    Private mvarLap As Integer

    Public CarIDX As Integer
    Public UserID As Integer
    Public CarNumber As Integer
    Public ClubName As String
    Public UserName As String
    Public AbbrevName As String
    Public Initials As String
    Public TeamID As String
    Public TeamName As String
    Public CarNumberRaw As String
    Public CarPath As String
    Public CarClassID As String
    Public CarID As String
    Public IsPaceCar As Boolean
    Public IsAI As Boolean
    Public CarScreenName As String
    Public CarScreenNameShort As String
    Public CarClassShortName As String
    Public CarClassRelSpeed As String
    Public CarClassLicenseLevel As String
    Public CarClassMaxFuelPct As String
    Public CarClassWeightPenalty As String
    Public CarClassPowerAdjust As String
    Public CarClassDryTireSetLimit As String
    Public CarClassColor As String
    Public IRating As String
    Public LicLevel As String
    Public LicSubLevel As String
    Public LicString As String
    Public LicColor As String
    Public IsSpectator As Boolean
    Public CarDesignStr As String
    Public HelmetDesignStr As String
    Public SuitDesignStr As String
    Public CarNumberDesignStr As String
    Public CarSponsor_1 As String
    Public CarSponsor_2 As String
    Public CurDriverIncidentCount As String
    Public TeamIncidentCount As String
    Public FastRepairsUsed As String
    Public TotalDistanceKorM As Double
    Public F2Time As Single
    Public LapsCompleted As Integer
    Public ClassPosition As Integer
    Public RPM As Single
    Public SteerAngle As Single

    Private _LastLapTime As Single
    Private _BestLapTime As Single
    Private _BestLapNum As Integer

    'Fuel Calcs
    Private PrevLapFuelLevel As Single
    Private CurrentLapFuelLevel As Single

    'Functions
    Public Function IsOrWasOfftrack() As Boolean
        ' True while off track and for five seconds after the last tick that reported
        ' OffTrack, because the setter refreshes LastOfftrack on every such tick.
        If TrackSurface = iRacingSdkWrapper.TrackSurfaces.OffTrack Or (Now.Subtract(LastOfftrack).TotalSeconds <= OfftrackSecondsHeld) Then Return True
        Return False
    End Function

    Public Function FormattedIrating() As String
        ' IRating must hold a number; CDbl throws on empty or non-numeric text. Example:
        ' "1398" becomes "1.4k".
        Return Format(CDbl(IRating) / 1000, "0.0") & "k"
    End Function

    Public Function FormattedLicence() As String
        ' LicString must have at least three characters, or Substring throws. Example: "R
        ' 2.99" gives "R 2", which becomes "R2".
        Return Replace(LicString.Substring(0, 3), " ", "")
    End Function

    Public Function IsCompetitor() As Boolean
        If IsPaceCar = False And IsSpectator = False Then Return True
        Return False
    End Function

    Public Function IsOtherCompetitor() As Boolean
        If Me.IsPlayer = False And IsPaceCar = False And IsSpectator = False Then Return True
        Return False
    End Function

    Public Function IsDriving() As Boolean
        ' Being in the pit stall or NotInWorld does not count as driving.
        If TrackSurface = iRacingSdkWrapper.TrackSurfaces.AproachingPits Or TrackSurface = iRacingSdkWrapper.TrackSurfaces.OnTrack Or TrackSurface = iRacingSdkWrapper.TrackSurfaces.OffTrack Then Return True
        Return False
    End Function

    Public Function IsPlayer() As Boolean
        If CarIDX = PlayerCar.DriverCarIdx Then Return True
        Return False
    End Function

    'Properties
    Public Property RacePos() As Integer
        Get
            Return mvarPos
        End Get
        Set(value As Integer)
            ' The previous value is kept on every assignment, so RacePosPrevLap only holds
            ' last lap's position if RacePos is set once per lap. It stays -1 until the second
            ' assignment.
            mvarPosPrevLap = mvarPos
            mvarPos = value
        End Set
    End Property

    Public ReadOnly Property RacePosPrevLap() As Integer
        Get
            Return mvarPosPrevLap
        End Get
    End Property

    Public Property TrackSurface() As iRacingSdkWrapper.TrackSurfaces
        Get
            Return mvarTrackSurface
        End Get
        Set(value As iRacingSdkWrapper.TrackSurfaces)
            ' LastOfftrack moves forward on every off-track tick, but YellowFlags only counts
            ' the change into OffTrack. A long excursion therefore counts once.
            If value = iRacingSdkWrapper.TrackSurfaces.OffTrack Then
                LastOfftrack = Now
                If mvarTrackSurface <> iRacingSdkWrapper.TrackSurfaces.OffTrack Then YellowFlags += 1
            End If
            mvarTrackSurface = value
        End Set
    End Property

    Public Property Lap() As Integer
        Get
            Return mvarLap
        End Get
        Set(value As Integer)
            ' NewLapCalc runs before mvarLap changes. It also runs on any change, including
            ' the first set from 0 or a lap number going backwards.
            If value <> mvarLap Then NewLapCalc()
            mvarLap = value
        End Set
    End Property

    Public Property TrackPercent() As Single
        Get
            Return mvarTrackPercent
        End Get
        Set(value As Single)
            mvarPrevTrackPercent = mvarTrackPercent
            mvarTrackPercent = value
        End Set
    End Property

    Public ReadOnly Property PrevTrackPercent() As Single
        Get
            Return mvarPrevTrackPercent
        End Get
    End Property

    Public Property EstTime() As Single
        Get
            Return mvarESTTime
        End Get
        Set(value As Single)
            mvarESTTime = value
            ' HighestEST only ever rises here; this setter never lowers it.
            If value > cGlobals.HighestEST Then cGlobals.HighestEST = value
        End Set
    End Property

    Public Property CarClassEstLapTime() As Single
        Get
            Return mvarCarClassEstLapTime
        End Get
        Set(value As Single)
            mvarCarClassEstLapTime = value
        End Set
    End Property

    Public Property LastLapTime() As Single
        Get
            Return _LastLapTime
        End Get
        Set(value As Single)
            _LastLapTime = value
        End Set
    End Property

    Public Property BestLapTime() As Single
        Get
            Return _BestLapTime
        End Get
        Set(value As Single)
            _BestLapTime = value
        End Set
    End Property

    Public Property BestLapNum() As Integer
        Get
            Return _BestLapNum
        End Get
        Set(value As Integer)
            _BestLapNum = value
        End Set
    End Property

    Private Sub NewLapCalc()
        ' This is called on newlap. Deal with our (PLAYERS) fuel calcs
        ' During this To and soon after this new lap Subroutine is processed
        ' the telemetry reports the time and fuel consumed for the lap just completed
        ' so I need to wait until the next tick to take record of the fuel level
        ' And then use the prev lap fuel calc where necessary

        'currently this routine is impacted by teleports and people driving reverse etc
        'These need to be dealt with in the class/call to the class.

        If Me.IsPlayer Then
            'Fuel
            PrevLapFuelLevel = CurrentLapFuelLevel
            ' The fuel level is sampled when the lap number changes. FuelUsedThisLap measures
            ' from this snapshot, and FuelUsedPrevLap from the one before it.
            CurrentLapFuelLevel = cGlobals.Telem.FuelLevel.Value
        End If

    End Sub

    Public Function FuelUsedPrevLap() As Single
        If TrackSurface = iRacingSdkWrapper.TrackSurfaces.NotInWorld Then Return 0
        ' Example: 20.5 at the previous lap start and 18.2 at this one gives 2.3. Returns -1
        ' when the level did not drop, such as after refuelling or a reset, or before two
        ' snapshots exist.
        If PrevLapFuelLevel > CurrentLapFuelLevel Then
            Return PrevLapFuelLevel - CurrentLapFuelLevel
        Else
            ' May be problematic via Reset and such
            Return -1
        End If
    End Function

    Public Function FuelUsedThisLap() As Single
        If TrackSurface = iRacingSdkWrapper.TrackSurfaces.NotInWorld Then Return 0
        ' Compares this lap's starting snapshot with live telemetry. It returns -1 if fuel has
        ' not dropped since the lap began.
        If CurrentLapFuelLevel > cGlobals.Telem.FuelLevel.Value Then
            Return CurrentLapFuelLevel - cGlobals.Telem.FuelLevel.Value
        Else
            ' May be problematic vis Reset and such
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Signed distance in track units between this car and another car, taking the shorter way
    ''' round. It is positive when this car is further round than the other car. A result of 0
    ''' can also mean the same car, a car not driving, an unknown track length or an error.
    ''' </summary>
    Public Function DistanceFromDriver(OtherCarIDX As Integer) As Single

        'Both must be OnTrack. in or out of a pitstall is also sort of ontrack, but you get the gist.

        ' Entering/Exiting reports the rel position wrong indeed. However, its close enough for this function. As a typical position will be a correct-ish


        Dim CarA As clsDriver
        Dim TrackLength As Single
        Dim TrackLengthPerDeg As Single

        If OtherCarIDX = CarIDX Then Return 0 'Same Car

        If TrackPercent < 0 Then Return 0 'Not Driving

        CarA = cDriverInfo.DriverByCarIDX(OtherCarIDX)

        TrackLength = cWeekendInfo.TrackLengthMY()
        ' Dividing a position by it maps the lap onto 0 to 360.
        TrackLengthPerDeg = TrackLength / 360

        ' Floating division by zero does not throw in .NET, so this check still runs before
        ' the value is used.
        If TrackLength <= 0 Then Return 0 'Can't calc

        If CarA.TrackPercent < 0 Then Return 0

        Try

            Dim RacePosFromPlayerCarA As Single
            Dim RacePosFromPlayerCarB As Single

            RacePosFromPlayerCarA = cConv.TrackPercentToMY(CarA.TrackPercent)
            RacePosFromPlayerCarB = cConv.TrackPercentToMY(Me.TrackPercent)

            ' ok so an example. Player is on the finish line, (0) and the other car is on the line for its first turn. All is well here.
            ' Now turn down row 4 you gain near to 2 laps
            'Now do track Position *360 and we get 0.o
            'For this reason as you turn down row 4 the gap will drift up to 450. so, I halve everything.

            Dim RacePosCarAInDegs As Single
            Dim RacePosCarBInDegs As Single
            ' Example: on a 4000 track one degree is about 11.11. The other car at 3800 is
            ' about 342 degrees, and this car at 200 is about 18.
            RacePosCarAInDegs = RacePosFromPlayerCarA / TrackLengthPerDeg
            RacePosCarBInDegs = RacePosFromPlayerCarB / TrackLengthPerDeg

            Dim HalfLapInDegs As Single
            HalfLapInDegs = 180

            Dim LapDistApart As Single

            ' As this is geographic and not Timing it doesnt get messed up by SoF and driveability and such

            Select Case True

                ' Both cars are in the second half of the lap, so no wrap is possible and a
                ' plain difference is used.
                Case RacePosCarAInDegs >= HalfLapInDegs And RacePosCarBInDegs >= HalfLapInDegs 'both in second half of first half or both in first half before first turn
                    LapDistApart = RacePosCarBInDegs - RacePosCarAInDegs


                Case RacePosCarAInDegs >= HalfLapInDegs And RacePosCarBInDegs < HalfLapInDegs 'One behind the finish Line, One infront of the finish line
                    Dim theDif As Single
                    theDif = RacePosCarAInDegs - HalfLapInDegs
                    ' When this car trails the other by more than half a lap, going forward
                    ' across the line is shorter. Example: 360 - 342 + 18 = 36 degrees, about
                    ' 400 ahead.
                    If RacePosCarBInDegs < theDif Then
                        LapDistApart = 360 - RacePosCarAInDegs + RacePosCarBInDegs
                    Else
                        LapDistApart = -((RacePosCarAInDegs - RacePosCarBInDegs))
                    End If

                Case RacePosCarAInDegs < HalfLapInDegs And RacePosCarBInDegs >= HalfLapInDegs 'One behind the finish Line, One infront of the finish line
                    ' When the direct gap exceeds half a lap, the shorter way crosses the
                    ' line, so this car counts as behind. Example: other car at 18 and this
                    ' car at 342 gives -36 degrees.
                    If RacePosCarBInDegs - RacePosCarAInDegs > HalfLapInDegs Then
                        LapDistApart = -(360 - RacePosCarBInDegs + RacePosCarAInDegs)
                    Else
                        LapDistApart = RacePosCarBInDegs - RacePosCarAInDegs
                    End If

                Case RacePosCarAInDegs < HalfLapInDegs And RacePosCarBInDegs < HalfLapInDegs 'both in first half of first half or both in first half before first turn
                    LapDistApart = RacePosCarBInDegs - RacePosCarAInDegs

                ' Reached only when a comparison is false both ways, for example when a
                ' position is NaN.
                Case Else
                    Return 0


            End Select

            ' Converts degrees back to track units. Example: 36 degrees times 11.11 gives 400.
            Return (LapDistApart * TrackLengthPerDeg)
        Catch ex As Exception
            cLog.AddAction(ex, Reflection.MethodBase.GetCurrentMethod())
            Return 0
        End Try

    End Function

    Public Function ReadFromYaml(Yaml As String) As Boolean
        ' CarIdx:                     0
        ' UserName:
        ' AbbrevName:
        ' Initials:
        ' UserID:
        ' TeamID:                     0
        ' TeamName:                    
        ' CarNumber:                  1
        ' CarNumberRaw:               1
        ' CarPath:                    mx5 mx52016
        ' CarClassID:                 3954
        ' CarID:                      123
        ' CarIsPaceCar:               0
        ' CarIsAI:                    0
        ' CarScreenName:              Mazda MX-5 Cup
        ' CarScreenNameShort:         Mazda MX-5 Cup
        ' CarClassShortName:          MX-5 Cup
        ' CarClassRelSpeed:           10
        ' CarClassLicenseLevel:       0
        ' CarClassMaxFuelPct:         1.0
        ' CarClassWeightPenalty:      0.0 kg
        ' CarClassPowerAdjust:        0.0%
        ' CarClassDryTireSetLimit:    0
        ' CarClassColor:              0x80ffff
        ' IRating:                    1398
        ' LicLevel:                   2
        ' LicSubLevel:                7
        ' LicString:                  R 2.99
        ' LicColor:                   0x0080e8
        ' IsSpectator:                0
        ' CarDesignStr:               FFFFFF,000000,000000
        ' HelmetDesignStr:            FFFFFF,000000,000000
        ' SuitDesignStr:              FFFFFF,0000C0,DEDEDE
        ' CarNumberDesignStr:         1,000000
        ' CarSponsor_1:               0
        ' CarSponsor_2:               0


        Dim myData As String() = Split(Yaml, vbLf)

        For i = 0 To myData.Length - 1

            ' Only the first colon splits, so a value that itself contains a colon is kept whole.
            Dim key As String() = Split(myData(i), ":", 2)

            If key.Length > 1 Then
                ' Trim also removes a trailing carriage return, so CRLF input still matches
                ' the keys.
                key(0) = key(0).Trim
                ' All double quotes are stripped from the value, including any inside it.
                key(1) = Replace(key(1).Trim, DblQuote, "")

                ' Unknown keys are ignored. Fields whose keys are absent keep their earlier
                ' values, so calling this again only overwrites what the text contains.
                Select Case key(0)
                    ' CInt throws on empty or non-numeric text here, and also for UserID and
                    ' CarNumber.
                    Case "CarIdx" : CarIDX = CInt(key(1))
                    Case "UserName"
                        UserName = key(1)
                        ' Only names containing Chr(195) are passed to FixMojiBake.
                        If UserName.Contains(Chr(195)) Then UserName = FixMojiBake(UserName)
                    Case "AbbrevName" : AbbrevName = key(1)
                    Case "Initials" : Initials = key(1)
                    Case "UserID" : UserID = CInt(key(1))
                    Case "TeamID" : TeamID = key(1)
                    Case "TeamName" : TeamName = key(1)
                    ' CInt drops leading zeros, so "007" becomes 7. CarNumberRaw keeps the
                    ' text as given.
                    Case "CarNumber" : CarNumber = CInt(key(1))
                    Case "CarNumberRaw" : CarNumberRaw = key(1)
                    Case "CarPath" : CarPath = key(1)
                    Case "CarClassID" : CarClassID = key(1)
                    Case "CarID" : CarID = key(1)
                    Case "CarIsPaceCar" : IsPaceCar = ToBool(key(1))
                    Case "CarIsAI" : IsAI = ToBool(key(1))
                    Case "CarScreenName" : CarScreenName = key(1)
                    Case "CarScreenNameShort" : CarScreenNameShort = key(1)
                    Case "CarClassShortName" : CarClassShortName = key(1)
                    Case "CarClassRelSpeed" : CarClassRelSpeed = key(1)
                    Case "CarClassLicenseLevel" : CarClassLicenseLevel = key(1)
                    Case "CarClassMaxFuelPct" : CarClassMaxFuelPct = key(1)
                    Case "CarClassWeightPenalty" : CarClassWeightPenalty = key(1)
                    Case "CarClassPowerAdjust" : CarClassPowerAdjust = key(1)
                    Case "CarClassDryTireSetLimit" : CarClassDryTireSetLimit = key(1)
                    Case "CarClassColor" : CarClassColor = key(1)
                    Case "IRating" : IRating = key(1)
                    Case "LicLevel" : LicLevel = key(1)
                    Case "LicSubLevel" : LicSubLevel = key(1)
                    Case "LicString" : LicString = key(1)
                    Case "LicColor" : LicColor = key(1)
                    Case "IsSpectator" : IsSpectator = ToBool(key(1))
                    Case "CarDesignStr" : CarDesignStr = key(1)
                    Case "HelmetDesignStr" : HelmetDesignStr = key(1)
                    Case "SuitDesignStr" : SuitDesignStr = key(1)
                    Case "CarNumberDesignStr" : CarNumberDesignStr = key(1)
                    Case "CarSponsor_1" : CarSponsor_1 = key(1)
                    Case "CarSponsor_2" : CarSponsor_2 = key(1)
                    Case "CurDriverIncidentCount" : CurDriverIncidentCount = key(1)
                    Case "TeamIncidentCount" : TeamIncidentCount = key(1)
                End Select

            End If

        Next

        ' Always returns True; a parse failure surfaces as an exception instead.
        Return True
    End Function

End Class
