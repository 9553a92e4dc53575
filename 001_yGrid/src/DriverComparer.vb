Public Module DriverComparer

    ''' <summary>
    ''' A null entry gives False, so a search over an array with empty slots does not throw.
    ''' </summary>
    Public Function FindPlayerInArray(Driver As clsDriver) As Boolean
        If Driver Is Nothing Then
            Return False
        End If
        Return Driver.IsPlayer
    End Function

    Public Class clsPositionComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim iX As clsDriver
            Dim iY As clsDriver

            ' The cast is outside the Try, so an argument that is not a clsDriver throws to the
            ' caller instead of being logged.
            iX = CType(x, clsDriver)
            iY = CType(y, clsDriver)

            Try
                ' Null entries always sort after every car.
                If iX Is Nothing And iY IsNot Nothing Then Return 1 'If x is null and y is not, y goes first
                If iX IsNot Nothing And iY Is Nothing Then Return -1 'If x is not null and y is, x goes first
                If iX Is Nothing And iY Is Nothing Then Return 0 'Both null.

                ' Ascending, so position 1 comes first.
                If iX.RacePos < iY.RacePos Then
                    Return -1
                ElseIf iX.RacePos = iY.RacePos Then
                    Return 0
                Else
                    Return 1
                End If

            Catch ex As Exception
                ' Any other failure is logged and the pair counts as equal, so the sort goes on.
                LibLorbetoWin.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                Return 0
            End Try
        End Function
    End Class

    Public Class clsDistFromPlayerComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim iX As clsDriver
            Dim iY As clsDriver

            iX = CType(x, clsDriver)
            iY = CType(y, clsDriver)

            Try
                Dim fX As Single
                Dim fY As Single

                If iX Is Nothing And iY IsNot Nothing Then Return 1 'If x is null and y is not, y goes first
                If iX IsNot Nothing And iY Is Nothing Then Return -1 'If x is not null and y is, x goes first
                If iX Is Nothing And iY Is Nothing Then Return 0 'Both null.

                fX = iX.DistanceFromPlayerMorY
                fY = iY.DistanceFromPlayerMorY

                ' A car at -1 sorts after every other car, so the order stays consistent.
                If fX = -1 And fY = -1 Then Return 0
                If fX = -1 Then
                    Return 1
                End If

                If fY = -1 Then
                    Return -1
                End If

                ' Descending, so the farthest car sorts first: with 12.5 and 40, 40 comes first.
                If fX < fY Then
                    Return 1
                ElseIf fX = fY Then
                    Return 0
                Else
                    Return -1
                End If

            Catch ex As Exception
                LibLorbetoWin.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                Return 0
            End Try
        End Function
    End Class

    Public Class clsRacePosComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim iX As clsDriver
            Dim iY As clsDriver

            iX = CType(x, clsDriver)
            iY = CType(y, clsDriver)

            Try
                Dim fX As Single
                Dim fY As Single

                If iX Is Nothing And iY IsNot Nothing Then Return 1 'If x is null and y is not, y goes first
                If iX IsNot Nothing And iY Is Nothing Then Return -1 'If x is not null and y is, x goes first
                If iX Is Nothing And iY Is Nothing Then Return 0 'Both null.

                fX = iX.RacePos
                fY = iY.RacePos

                ' Zero or negative positions count as 999, so cars without a place sort with the
                ' highest numbers.
                If fX <= 0 Then
                    fX = 999
                End If

                If fY <= 0 Then
                    fY = 999
                End If

                ' Descending: with positions 3, 0 and 1 the order is 0 (as 999), 3, 1.
                If fX < fY Then
                    Return 1
                ElseIf fX = fY Then
                    Return 0
                Else
                    Return -1
                End If
            Catch ex As Exception
                LibLorbetoWin.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                Return 0
            End Try
        End Function
    End Class

    Public Class clsRaceOrderSort
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim iX As clsDriver
            Dim iY As clsDriver

            iX = CType(x, clsDriver)
            iY = CType(y, clsDriver)

            Try
                If iX Is Nothing And iY IsNot Nothing Then Return 1 'If x is null and y is not, y goes first
                If iX IsNot Nothing And iY Is Nothing Then Return -1 'If x is not null and y is, x goes first
                If iX Is Nothing And iY Is Nothing Then Return 0 'Both null.

                ' More laps first, then the car farther round the lap; equal laps and progress
                ' compare equal.
                If iX.Lap > iY.Lap Then Return -1
                If iX.Lap < iY.Lap Then Return 1

                If iX.TrackPercent > iY.TrackPercent Then Return -1
                If iX.TrackPercent < iY.TrackPercent Then Return 1

                Return 0
            Catch ex As Exception
                LibLorbetoWin.Globals.modGlobals.cLog.AddAction(ex, System.Reflection.MethodBase.GetCurrentMethod())
                Return 0
            End Try
        End Function
    End Class
End Module
