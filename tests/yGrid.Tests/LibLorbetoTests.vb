Imports LibLorbeto
Imports LibLorbeto.cColours

Public Class LibLorbetoTests

    <Fact>
    Public Sub CollectionCountsFromOneAndFindsByKey()
        ' The collection counts from one, so Items(1) is the first item added.
        Dim Items As New clsCollection(Of String)
        Items.Add("pace car", "0")
        Items.Add("player", "5")
        Items.Add("unkeyed")

        Assert.Equal("pace car", Items(1))
        Assert.Equal("unkeyed", Items.ByIndex(3))
        ' A String argument looks up by key, while ByID(5) finds the item whose key is "5".
        Assert.Equal("player", Items("5"))
        Assert.Equal("player", Items.ByID(5))
        Assert.True(Items.Contains("0"))
        Assert.False(Items.Contains("1"))
        ' A missing key throws from ByKey, while Contains just returns False.
        Assert.Throws(Of KeyNotFoundException)(Function() Items.ByKey("1"))
        ' A duplicate key "5" is refused, and the collection still holds three items as the last
        ' assert shows.
        Assert.Throws(Of ArgumentException)(Sub() Items.Add("again", "5"))
        Assert.Equal({"pace car", "player", "unkeyed"}, Items.ToArray)
    End Sub

    <Fact>
    Public Sub ZeroBasedCollectionInsertsAfterAndRemoves()
        Dim Rows As New clsCollectionZB(Of String)
        Rows.Add("a", "A")
        Rows.Add("c")
        ' The fourth argument names the entry to insert after; "b" lands after "a" and "d" after
        ' "c".
        Rows.Add("b", "B", , "a")
        Rows.Add("d", , , "c")

        Assert.Equal({"a", "b", "c", "d"}, Rows.ToArray)
        Assert.Equal("a", Rows(0))
        Assert.Equal("b", Rows("B"))

        Rows.Remove("B")
        ' After "B" goes by key, index 0 removes "a", leaving "c" and "d".
        Rows.Remove(0)
        Assert.Equal({"c", "d"}, Rows.ToArray)
        Assert.False(Rows.Contains("B"))
        Assert.False(Rows.Contains("A"))
    End Sub

    <Fact>
    Public Sub DimOrBrightenDarkensLightColoursAndLightensDarkOnes()
        ' Black is brightened by 40 to 40,40,40, and white is dimmed by 40 to 255-40 = 215.
        Assert.Equal(Color.FromArgb(40, 40, 40).ToArgb, modColours.DimOrBrighten(Color.Black, 40).ToArgb)
        Assert.Equal(Color.FromArgb(215, 215, 215).ToArgb, modColours.DimOrBrighten(Color.White, 40).ToArgb)
        ' Lighten adds 50 to each channel and stops at 255, so 250 gives 255 and 0 gives 50.
        Assert.Equal(Color.FromArgb(255, 50, 50).ToArgb, modColours.Lighten(Color.FromArgb(250, 0, 0), 50).ToArgb)
    End Sub

End Class
