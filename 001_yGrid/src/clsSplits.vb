''' <summary>
''' Holds track sector splits in the order they are added and looks them up by sector number,
''' reading item SectorNum + 1. Sector 0 therefore reads item 1, so splits must be added in sector
''' order.
''' </summary>
Public Class clsSplits

    Private colSplits As New LibLorbeto.clsCollection(Of clsSplit)

    Public Sub Clear()
        colSplits.Clear()
    End Sub

    Public Sub Add(ByVal Split As clsSplit)
        colSplits.Add(Split)
    End Sub

    Default Public ReadOnly Property Split(ByVal SectorNum As Integer) As clsSplit
        Get
            Return colSplits(SectorNum + 1)
        End Get
    End Property

    Public ReadOnly Property SectorStartPercent(ByVal SectorNum As Integer) As Single
        Get
            Return colSplits(SectorNum + 1).SectorStartPercent
        End Get
    End Property

End Class
