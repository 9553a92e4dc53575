''' <summary>
''' Converts fractions to rounded percentages or to lengths scaled by cWeekendInfo.TrackLengthMY,
''' and speeds in metres per second to whole km/h or mph.
''' </summary>
Public Class clsConverter
    Function DistanceToPercentage(ByVal Distance As Single) As Double
        ' For example, 0.4567 gives 45.7, rounded to one decimal place.
        Return Math.Round((Distance * 100), 1)
    End Function
    Function TrackPercentToMY(ByVal Distance As Single) As Double
        Return Math.Round(cWeekendInfo.TrackLengthMY * Distance, 2)
    End Function
    Function MPSToKMH(ByVal MPS As Single) As Single
        Return CType(Math.Round(MPS * 3.6, 0), Single)
    End Function
    Function MPSToMPH(ByVal MPS As Single) As Single
        Return CType(Math.Round(MPS * 2.237, 0), Single)
    End Function
End Class
