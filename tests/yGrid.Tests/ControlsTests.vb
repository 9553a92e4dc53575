Imports System.Reflection
Imports LibLorbetoControls
Imports LibLorbetoControls.CustomControls

Public Class ControlsTests

    Private Function Grid(ParamArray Rows()() As String) As ListControl
        Dim List As New ListControl With {.Size = New Size(400, 200)}
        List.SetHeader({"Pos", "Name"})
        For Each Cells As String() In Rows
            Dim Row As New clsRow
            Row.AddCell(Cells(0))
            Row.AddCell(Cells(1))
            List.AddRow(Row)
        Next
        Return List
    End Function

    <Fact>
    Public Sub RowsSortAsNumbersAsTextAndDescending()
        Dim List As ListControl = Grid({"10", "cara"}, {"999", "Ben"}, {"2", "alex"})

        List.SetupSort(0, SortOrder.Ascending)
        List.DrawGrid()
        Assert.Equal({"2", "10", "999"}, Column(List, 0))

        List.SetupSort(1, SortOrder.Ascending)
        List.DrawGrid()
        Assert.Equal({"alex", "Ben", "cara"}, Column(List, 1))

        List.SetupSort(0, SortOrder.Descending)
        List.DrawGrid()
        Assert.Equal({"999", "10", "2"}, Column(List, 0))
    End Sub

    <Fact>
    Public Sub OwnerDrawnTabTakesItsPageColours()
        Dim Tabs As New clsTabControl With {.DrawMode = TabDrawMode.OwnerDrawFixed}
        Tabs.TabPages.Add(New TabPage("Grid") With {.BackColor = Color.DarkOliveGreen, .ForeColor = Color.Yellow})
        Dim Canvas As New Bitmap(60, 24)

        Using G As Graphics = Graphics.FromImage(Canvas)
            G.Clear(Color.Black)
            Dim Args As New DrawItemEventArgs(G, New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold), New Rectangle(0, 0, 60, 24), 0, DrawItemState.Selected)
            GetType(TabControl).GetMethod("OnDrawItem", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Tabs, {Args})
        End Using

        Assert.Equal(Color.DarkOliveGreen.ToArgb, Canvas.GetPixel(58, 22).ToArgb)
        Dim Pixels = From X In Enumerable.Range(0, 60) From Y In Enumerable.Range(0, 24) Select Canvas.GetPixel(X, Y)
        Assert.Contains(Pixels, Function(P) P.R > 200 And P.G > 200 And P.B < 100)
    End Sub

End Class
