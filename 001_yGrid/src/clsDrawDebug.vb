' Debug grid window sorted ascending by its first column, with user sorting and multi-select
' turned off.
Imports System.Windows.Forms
Imports LibLorbetoWin

Public Class clsDrawDebug
	Inherits LibLorbetoWin.frmWindow

	Sub New(ByVal FormName As String, ByVal BGColor As Color, ByVal HeaderRow() As String)
		MyBase.New(FormName, BGColor, HeaderRow)
		SetupSort(0, SortOrder.Ascending)

		List1.AllowUserSorting = False
		List1.AllowMultiSelect = False
	End Sub

End Class
