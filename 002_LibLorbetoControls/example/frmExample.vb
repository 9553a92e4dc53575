Imports LibLorbetoControls
Imports LibLorbetoControls.CustomControls

''' <summary>
''' Example: a clsTabControl in owner-draw mode with two pages in their own colours; on the first,
''' a ListControl whose rows sort when a header is clicked.
''' </summary>
Public Class frmExample
    Inherits Form

    ''' <summary>
    ''' Shared Main serves as the entry point and runs the message loop until the form closes.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New frmExample)
    End Sub

    Public Sub New()
        Text = "LibLorbetoControls example"
        ClientSize = New Size(480, 260)

        ' With OwnerDrawFixed the tab headers are painted by the control's own drawing code rather
        ' than by Windows, and every tab has the same size.
        Dim Tabs As New clsTabControl With {.DrawMode = TabDrawMode.OwnerDrawFixed, .Dock = DockStyle.Fill}
        Dim GridPage As New TabPage("Grid") With {.BackColor = Color.DarkSlateBlue, .ForeColor = Color.White}
        Dim NotesPage As New TabPage("Notes") With {.BackColor = Color.DarkOliveGreen, .ForeColor = Color.Yellow}
        Tabs.TabPages.AddRange({GridPage, NotesPage})

        Dim List As New ListControl With {.Dock = DockStyle.Fill, .AllowUserSorting = True}
        List.SetHeader({"Pos", "Name", "Best Lap"})
        ' The rows are added out of order so that a header click visibly reorders them; Pos holds
        ' 10 and 2, which order one way as numbers and the other way as text.
        For Each Entry As String() In {({"3", "Cara", "1:19.6"}), ({"1", "Ben", "1:17.9"}), ({"10", "Finn", "1:23.1"}), ({"2", "Alex", "1:18.4"})}
            Dim Row As New clsRow
            ' Each string becomes a cell, in the same column order as the header.
            For Each Text As String In Entry
                Row.AddCell(Text)
            Next
            List.AddRow(Row)
        Next
        ' Docked to fill, the list takes up the whole Grid page.
        GridPage.Controls.Add(List)
        NotesPage.Controls.Add(New Label With {.Text = "Click a header of the grid to sort on it; click again to reverse.", .Dock = DockStyle.Fill})

        Controls.Add(Tabs)
    End Sub

End Class
