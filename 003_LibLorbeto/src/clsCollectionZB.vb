''' <summary>
''' clsCollection with positions counted from 0, as ListControl keeps its rows.
''' </summary>
Public Class clsCollectionZB(Of T)
    Inherits clsCollection(Of T)

    Public Sub New()
        mvarBase = 0
    End Sub
End Class
