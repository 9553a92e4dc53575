' Alerts grid window: it centres both header cells and sorts by the second column, distance, in
' descending order, so larger distances are listed first.
Imports LibLorbeto
Imports System.Windows.Forms

Public Class clsDrawAlerts
	Inherits LibLorbetoWin.frmWindow

	Sub New(ByVal FormName As String, ByVal BGColor As Color, ByVal HeaderRow() As String)
		MyBase.New(FormName, BGColor, HeaderRow)
		SetupSort(1, SortOrder.Descending)

		Header.Cells.Item(0).Alignment = LibLorbetoControls.CustomControls.CellAlignment.hCentre
		Header.Cells.Item(1).Alignment = LibLorbetoControls.CustomControls.CellAlignment.hCentre
	End Sub
End Class
