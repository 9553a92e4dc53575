Namespace CustomControls

    ''' <summary>
    ''' One ListControl row: its cells in column order and its colours. BG starts as the global grid
    ''' background, which ListControl.AddRow swaps for its own body background.
    ''' </summary>
    Public Class clsRow
        Public Cells As New List(Of clsCell)
        Public BG As Color = clr_GridBG
        Public FG As Color = Color.Empty
        Public Key As String = ""
        Public Index As Integer
        Public Selected As Boolean
        Public Bounds As Rectangle
        Public DefaultAlignment As CellAlignment = CellAlignment.None

        Public Function AddCell(Text As String) As clsCell
            Dim Cell As New clsCell
            Cell.Text = Text
            Cells.Add(Cell)
            Return Cell
        End Function
    End Class

End Namespace
