''' <summary>
''' Draws its own tab headers. Each header is filled with its page's BackColor, and the caption is
''' drawn in the page's ForeColor, shifted 1 pixel right and either 2 pixels up when the state is
''' exactly Selected or 1 pixel down otherwise. DrawItem is only raised when DrawMode is
''' OwnerDrawFixed.
''' </summary>
Public Class clsTabControl
    Inherits TabControl

    Public Sub New()
        MyBase.New()
    End Sub

    Private Sub DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles MyBase.DrawItem
        Dim tPage As TabPage = TabPages(e.Index)

        Using PageBrush As New SolidBrush(tPage.BackColor)
            e.Graphics.FillRectangle(PageBrush, e.Bounds)
        End Using

        Dim paddedBounds As Rectangle = e.Bounds
        Dim yOffset As Integer = If(e.State = DrawItemState.Selected, -2, 1)
        paddedBounds.Offset(1, yOffset)
        TextRenderer.DrawText(e.Graphics, tPage.Text, e.Font, paddedBounds, tPage.ForeColor)
    End Sub

    Private Sub SystemColorsChanged(sender As Object, e As System.EventArgs) Handles MyBase.SystemColorsChanged

    End Sub

End Class
