Namespace CustomControls

    ''' <summary>
    ''' One cell of a ListControl row. Empty colours and an alignment of None take the row's or the
    ''' header's.
    ''' </summary>
    Public Class clsCell
        Public Text As String = ""
        Public FG As Color = Color.Empty
        Public BG As Color = Color.Empty
        Public Alignment As CellAlignment = CellAlignment.None
        Public FixedWidth As Single
    End Class

End Namespace
