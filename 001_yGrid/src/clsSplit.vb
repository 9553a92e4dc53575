''' <summary>
''' Holds one sector's number and the lap percentage where it starts.
''' </summary>
Public Class clsSplit
    Public SectorNum As Integer
    Public SectorStartPercent As Single
End Class
