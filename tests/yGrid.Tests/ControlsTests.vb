Imports System.Reflection
Imports LibLorbetoControls
Imports LibLorbetoControls.CustomControls

Public Class ControlsTests

    ''' <summary>
    ''' Builds a 400 by 200 list with a Pos and Name header; each row's Key is its name, so a test
    ''' can find a row after sorting moves it.
    ''' </summary>
    Private Function Grid(ParamArray Rows()() As String) As ListControl
        Dim List As New ListControl With {.Size = New Size(400, 200)}
        List.SetHeader({"Pos", "Name"})
        For Each Cells As String() In Rows
            Dim Row As New clsRow With {.Key = Cells(1)}
            Row.AddCell(Cells(0))
            Row.AddCell(Cells(1))
            List.AddRow(Row)
        Next
        Return List
    End Function

    <Fact>
    Public Sub RowsSortAsNumbersAsTextAndDescending()
        Dim List As ListControl = Grid({"10", "cara"}, {"999", "Ben"}, {"2", "alex"})
        ' Focuses the third row added, alex; its Pos of 2 sorts it first, and the focus must
        ' follow it there.
        List.FocusRow(2)

        List.SetupSort(0, SortOrder.Ascending)
        List.DrawGrid()
        ' Pos sorts as numbers: as text the order would be 10, 2, 999.
        Assert.Equal({"2", "10", "999"}, Column(List, 0))
        Assert.Equal("alex", List.FocusedRow.Key)
        Assert.Equal({0, 1, 2}, List.Select(Function(R) R.Index))

        List.SetupSort(1, SortOrder.Ascending)
        List.DrawGrid()
        ' Names sort ignoring case; an ordinal sort would put Ben before alex.
        Assert.Equal({"alex", "Ben", "cara"}, Column(List, 1))

        List.SetupSort(0, SortOrder.Descending)
        List.DrawGrid()
        Assert.Equal({"999", "10", "2"}, Column(List, 0))
    End Sub

    <Fact>
    Public Sub TheRowJustBelowThePageScrollsIntoView()
        Dim List As ListControl = Grid(Enumerable.Range(1, 30).Select(Function(N) {CStr(N), "car " & N}).ToArray)
        List.DrawGrid()
        Dim VisibleRows As Integer = Field(Of Integer)(List, "VisibleRows")
        Assert.InRange(VisibleRows, 1, 20)

        ' With the top row at 0 the page shows indices 0 to VisibleRows - 1, so this index is the
        ' first hidden row, and showing it must scroll.
        List.EnsureVisible(VisibleRows)
        Assert.True(Field(Of Integer)(List, "TopRowIndex") > 0)
    End Sub

    <Fact>
    Public Sub HeaderWidthsColoursAndBackgroundAreReplacedNotAddedTo()
        Dim List As ListControl = Grid({"1", "alex"})
        List.SetHeader({"Pos", "Name"})
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() List(2))

        List.MakeTransparent()
        List.MakeOpaque(Color.Navy)
        Dim Plain As New ListControl With {.BackColor = Color.Navy}
        ' Making the list transparent and then opaque again must leave the header colour a fresh
        ' Navy list would have.
        Assert.Equal(Field(Of Color)(Plain, "mvarHeaderBG"), Field(Of Color)(List, "mvarHeaderBG"))

        Dim Background As Image = Part(Of PictureBox)(List).BackgroundImage
        List.Size = New Size(300, 150)
        ' Resizing replaces the background image and disposes the old one; a disposed GDI+ image
        ' throws ArgumentException when its Width is read.
        Assert.Throws(Of ArgumentException)(Function() Background.Width)
    End Sub

    Private Function Field(Of T)(Owner As Object, Name As String) As T
        ' Finds private fields declared on the runtime type only, not those of its base classes.
        Return Owner.GetType.GetField(Name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Owner)
    End Function

    <Fact>
    Public Sub OwnerDrawnTabTakesItsPageColours()
        Dim Tabs As New clsTabControl With {.DrawMode = TabDrawMode.OwnerDrawFixed}
        Tabs.TabPages.Add(New TabPage("Grid") With {.BackColor = Color.DarkOliveGreen, .ForeColor = Color.Yellow})
        Dim Canvas As New Bitmap(60, 24)

        Using G As Graphics = Graphics.FromImage(Canvas)
            G.Clear(Color.Black)
            Dim Args As New DrawItemEventArgs(G, New Font(FontFamily.GenericSansSerif, 10, FontStyle.Bold), New Rectangle(0, 0, 60, 24), 0, DrawItemState.Selected)
            ' OnDrawItem is protected, so it is called by reflection; Invoke dispatches to
            ' clsTabControl's override.
            GetType(TabControl).GetMethod("OnDrawItem", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Tabs, {Args})
        End Using

        ' The corner pixel shows that the page colour fills the whole tab bounds over the black
        ' background.
        Assert.Equal(Color.DarkOliveGreen.ToArgb, Canvas.GetPixel(58, 22).ToArgb)
        Dim Pixels = From X In Enumerable.Range(0, 60) From Y In Enumerable.Range(0, 24) Select Canvas.GetPixel(X, Y)
        ' Some pixel must be near yellow, the page's text colour, with room for anti-aliased
        ' edges.
        Assert.Contains(Pixels, Function(P) P.R > 200 And P.G > 200 And P.B < 100)
    End Sub

End Class
