Namespace CustomControls

    ''' <summary>
    ''' Orders rows on the cells in SortCol: as numbers where both are numbers, else as text. A row
    ''' with no cell there sorts as empty text. Descending reverses the order.
    ''' </summary>
    Public Class clsRowComparer
        Implements IComparer(Of clsRow)

        Public SortCol As Integer
        Public SortOrder As SortOrder = SortOrder.Ascending

        Public Function Compare(x As clsRow, y As clsRow) As Integer Implements IComparer(Of clsRow).Compare
            Dim TextX As String = CellText(x)
            Dim TextY As String = CellText(y)
            Dim Result As Integer

            If IsNumeric(TextX) AndAlso IsNumeric(TextY) Then
                Result = CDbl(TextX).CompareTo(CDbl(TextY))
            Else
                Result = String.Compare(TextX, TextY, StringComparison.CurrentCultureIgnoreCase)
            End If

            If SortOrder = SortOrder.Descending Then Result = -Result
            Return Result
        End Function

        Private Function CellText(Row As clsRow) As String
            If SortCol < Row.Cells.Count AndAlso Row.Cells(SortCol) IsNot Nothing Then Return Row.Cells(SortCol).Text
            Return ""
        End Function
    End Class

End Namespace
