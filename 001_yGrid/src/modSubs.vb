''' <summary>
''' Shared helpers for a race-telemetry display: they re-decode text, read telemetry fields, turn
''' driver colour strings into colours for grid cells or ListView subitems, map track-surface states
''' to labels, and format seconds as clock-style text. Each colour routine reads an eight-character
''' string and takes its last six characters as red, green and blue hex pairs. Class colouring
''' depends on cWeekendInfo.MultiClassRace being set before it runs. FixMojiBake and the colour
''' routines catch exceptions instead of raising them.
''' </summary>
Public Module modSubs
    Public Function FixMojiBake(Username As String) As String
        Try
            ' Get the bytes of the username
            Dim bytes() As Byte = System.Text.Encoding.Default.GetBytes(Username)

            ' Convert the username to UTF-8
            Return System.Text.Encoding.UTF8.GetString(bytes)
        Catch ex As Exception
            ' A Nothing username makes GetBytes throw, so Nothing comes back unchanged.
            Return Username
        End Try
    End Function

    Public Function ReadField(FieldName As String) As Object
        ' The CType cast is not caught here, so a field value of any other type raises an
        ' exception in the caller.
        Return CType(cGlobals.Telem.GetField(FieldName), iRacingSdkWrapper.TelemetryValue(Of Object))
    End Function

    Public Function ToBool(Value As String) As Boolean
        ' Only the exact text "0" is False; "", "false" and Nothing all give True.
        If Value = "0" Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function GetLicenseColour(Driver As clsDriver) As Color
        Try
            ' The first two characters are skipped. For example, "0xFFCC00" gives "&HFF", "&HCC"
            ' and "&H00", which Val reads as hex: 255, 204, 0.
            If Driver.LicColor.Length = 8 Then
                Dim LiRedC As String = "&H" & Driver.LicColor.Substring(2, 2)
                Dim LiGreenC As String = "&H" & Driver.LicColor.Substring(4, 2)
                Dim LiBlueC As String = "&H" & Driver.LicColor.Substring(6, 2)

                Dim ret As Color = Color.FromArgb(Val(LiRedC), Val(LiGreenC), Val(LiBlueC))
                ' Unlike the SetLicenseColour overloads, this check ignores case and surrounding
                ' spaces.
                If Driver.LicString.ToUpper.Trim.StartsWith("A") Then
                    ret = LibLorbeto.cColours.modColours.Lighten(ret, 50)
                End If

                Return ret
            Else
                ' A string of any other length, or a Nothing LicColor (caught below), gives
                ' clr_DefaultDriver.
                Return clr_DefaultDriver
            End If
        Catch ex As Exception
            Return clr_DefaultDriver
        End Try

    End Function
    Public Sub SetLicenseColour(Driver As clsDriver, C As LibLorbetoControls.CustomControls.clsCell)
        Try
            If Driver.LicColor.Length = 8 Then
                Dim LiRedC As String = "&H" & Driver.LicColor.Substring(2, 2)
                Dim LiGreenC As String = "&H" & Driver.LicColor.Substring(4, 2)
                Dim LiBlueC As String = "&H" & Driver.LicColor.Substring(6, 2)

                C.BG = Color.FromArgb(Val(LiRedC), Val(LiGreenC), Val(LiBlueC))
                ' This check is case-sensitive and does not trim, so " C" or "c" get white text.
                If Driver.LicString.StartsWith("C") Then
                    C.FG = Color.Black
                Else
                    C.FG = Color.White
                End If
            Else
                ' With a bad length only FG changes, so BG keeps whatever it had before.
                C.FG = Color.LightSlateGray
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Sub SetLicenseColour(LVI As ListViewItem.ListViewSubItem, Driver As clsDriver)
        Try
            If Driver.LicColor.Length = 8 Then
                Dim LiRedC As String = "&H" & Driver.LicColor.Substring(2, 2)
                Dim LiGreenC As String = "&H" & Driver.LicColor.Substring(4, 2)
                Dim LiBlueC As String = "&H" & Driver.LicColor.Substring(6, 2)

                LVI.BackColor = Color.FromArgb(Val(LiRedC), Val(LiGreenC), Val(LiBlueC))
                If Driver.LicString.StartsWith("C") Then
                    LVI.ForeColor = Color.Black
                Else
                    LVI.ForeColor = Color.White
                End If
                ' Bold is applied only when the colour string is valid.
                LVI.Font = New Font(LVI.Font, FontStyle.Bold)
            Else
                LVI.ForeColor = Color.LightSlateGray
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub SetClassColour(Driver As clsDriver, C As LibLorbetoControls.CustomControls.clsCell)
        Try
            ' Single-class sessions get no background change, only white text.
            If cWeekendInfo.MultiClassRace Then
                Try

                    ' In a multiclass race, a string of any other length leaves both colours
                    ' untouched.
                    If (Driver.CarClassColor.Length = 8) Then
                        Dim LiRedC As String = "&H" & Driver.CarClassColor.Substring(2, 2)
                        Dim LiGreenC As String = "&H" & Driver.CarClassColor.Substring(4, 2)
                        Dim LiBlueC As String = "&H" & Driver.CarClassColor.Substring(6, 2)

                        C.BG = Color.FromArgb(Val(LiRedC), Val(LiGreenC), Val(LiBlueC))
                        C.FG = Color.Black
                    End If
                Catch ex As Exception
                    ' If parsing fails, text turns white, but a background may already have been
                    ' set.
                    C.FG = Color.White
                End Try
            Else
                C.FG = Color.White
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Sub SetClassColour(LVI As ListViewItem.ListViewSubItem, Driver As clsDriver)
        Try
            If cWeekendInfo.MultiClassRace Then
                Try
                    If (Driver.CarClassColor.Length = 8) Then
                        Dim LiRedC As String = "&H" & Driver.CarClassColor.Substring(2, 2)
                        Dim LiGreenC As String = "&H" & Driver.CarClassColor.Substring(4, 2)
                        Dim LiBlueC As String = "&H" & Driver.CarClassColor.Substring(6, 2)

                        LVI.BackColor = Color.FromArgb(Val(LiRedC), Val(LiGreenC), Val(LiBlueC))
                        LVI.ForeColor = Color.Black
                    End If
                Catch ex As Exception
                    LVI.ForeColor = Color.White
                End Try
            Else
                LVI.ForeColor = Color.White
            End If
            ' Bolding follows either branch, unlike the license overload, which bolds only valid
            ' colours.
            LVI.Font = New Font(LVI.Font, FontStyle.Bold)
        Catch ex As Exception

        End Try

    End Sub

    Public Function TrackStatus(Driver As clsDriver) As String
        Dim Ret As String = ""
        ' Surfaces not listed give an empty string; NotInWorld gives "--".
        Select Case Driver.TrackSurface
            Case iRacingSdkWrapper.TrackSurfaces.OnTrack
                Ret = "Running"
            Case iRacingSdkWrapper.TrackSurfaces.InPitStall
                Ret = "Pitted"
            Case iRacingSdkWrapper.TrackSurfaces.AproachingPits
                Ret = "Pit Lane"
            Case iRacingSdkWrapper.TrackSurfaces.OffTrack
                Ret = "Off Track"
            Case iRacingSdkWrapper.TrackSurfaces.NotInWorld
                Ret = "--"
            Case Else
                Ret = ""
        End Select

        Return Ret
    End Function

    Public Function SecondsToMMSSmmm(ByVal Seconds As Single) As String
        Dim sign As String = ""
        If Seconds < 0 Then
            sign = "-"
            Seconds = Math.Abs(Seconds)
        End If
        Dim Ret As String
        Dim tspan As TimeSpan
        tspan = TimeSpan.FromSeconds(Seconds)
        ' Minutes ignores whole hours. For example, 3725.5 seconds is 1h 2m 5.5s and prints
        ' "2:05.500".
        Ret = sign & tspan.Minutes & ":" & Format(tspan.Seconds, "00") & "." & Format(tspan.Milliseconds, "000")
        Return Ret
    End Function
    Public Function SecondsToMMSSm(ByVal Seconds As Single) As String
        Dim sign As String = ""
        If Seconds < 0 Then
            sign = "-"
            Seconds = Math.Abs(Seconds)
        End If
        Dim Ret As String
        Dim tspan As TimeSpan


        tspan = TimeSpan.FromSeconds(Seconds)
        If tspan.Minutes = 0 Then
            ' Tenths come from integer division, so they truncate. Below one minute the minutes
            ' part is dropped: 7.89 gives "7.8".
            Ret = sign & Format(tspan.Seconds, "0") & "." & tspan.Milliseconds \ 100
        Else
            Ret = sign & tspan.Minutes & ":" & Format(tspan.Seconds, "00") & "." & tspan.Milliseconds \ 100
        End If
        Return Ret
    End Function
    Public Function SecondsToMMSS(ByVal Seconds As Double) As String
        Dim sign As String = ""
        If Seconds < 0 Then
            sign = "-"
            Seconds = Math.Abs(Seconds)
        End If
        Dim Ret As String
        Dim tspan As TimeSpan


        tspan = TimeSpan.FromSeconds(Seconds)
        ' Fractions of a second are dropped. For example, 45.7 gives "45" and 125 gives "2:05".
        If tspan.Minutes = 0 Then

            Ret = sign & Format(tspan.Seconds, "0")
        Else

            Ret = sign & tspan.Minutes & ":" & Format(tspan.Seconds, "00")
        End If
        Return Ret
    End Function

End Module

''' <summary>
''' Members take implicit values 0 (Unknown) through 5 (Warmup) in declared order, so reordering
''' them changes any stored or compared numbers.
''' </summary>
Public Enum SessionType
    Unknown
    Practice
    Qualy
    Race
    TimeTrial
    Warmup
End Enum
