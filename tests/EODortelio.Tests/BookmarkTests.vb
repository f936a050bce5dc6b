Imports System.IO
Imports System.Reflection

' 2.16 Bookmarks: a bookmark keeps its grid cell in its description and its place in the bar in Qty;
' bookmarks are imported from Chrome's Bookmarks file.
Public Class BookmarkTests
    ''' <summary>
    ''' Builds a one-row table with the columns Bookmark.Read draws on. Columns added by name alone
    ''' hold text, so every value is stored as a string, and only the description and Qty differ
    ''' between tests.
    ''' </summary>
    Private Shared Function Row(description As Object, qty As Object) As Data.DataRow
        Dim table As New Data.DataTable
        For Each name In {"ID", "Address", "Zoom", "ScrollX", "ScrollY", "Description", "Domain", "Qty"}
            table.Columns.Add(name)
        Next
        Return table.Rows.Add(7, "http://a.example/", "-100", 0, 0, description, "a.example", qty)
    End Function

    <Fact>
    Public Sub TheBarOrderAndGridCellAreReadBackFromTheRow()
        ' The bookmarks are built out of bar order, with Qty 5 read before Qty 1. The later Sort
        ' goes through Bookmark's own comparison, and the test expects News (Qty 1) ahead of Shop
        ' (Qty 5).
        Dim second As New Bookmark
        ' The description packed by BuildDescriptionString with grid row 2 and column 3 must be
        ' split back by Read into the plain text and both indexes.
        second.Read(Row(Bookmark.BuildDescriptionString("Shop", 2, 3), "5"))
        Dim first As New Bookmark
        first.Read(Row("News", "1"))

        Assert.Equal("Shop", second.Description)
        Assert.Equal(2, second.GridRowIndex)
        Assert.Equal(3, second.GridColIndex)
        Assert.Equal("News", first.Description)
        Dim bar As New List(Of Bookmark) From {second, first}
        bar.Sort()
        Assert.Equal({"News", "Shop"}, bar.Select(Function(b) b.Description))
    End Sub

    <Fact>
    Public Sub EmptyColumnsGiveAnEmptyBookmark()
        Dim b As New Bookmark
        ' DBNull in both the description and Qty columns must read back as an empty description
        ' and an order index of 0, not as an error.
        b.Read(Row(DBNull.Value, DBNull.Value))
        Assert.Equal("", b.Description)
        Assert.Equal(0, b.OrderIndex)
    End Sub

    <Fact>
    Public Sub ADescriptionWithOneSeparatorKeepsTheTextBeforeIt()
        Dim b As New Bookmark
        ' With a single ";;;" in the string, the text before it becomes the description and the
        ' number after it the grid row. The column is not checked here.
        b.Read(Row("Shop;;;3", "1"))
        Assert.Equal("Shop", b.Description)
        Assert.Equal(3, b.GridRowIndex)
    End Sub

    <Fact>
    Public Sub ChromeBookmarksBarIsReadUpToItsFirstFolder()
        ' A minimal Chrome Bookmarks JSON: two url entries, then an empty folder, under
        ' bookmark_bar. Only the two url entries are expected back.
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "{ ""roots"": { ""bookmark_bar"": { ""children"": [ " &
            "{ ""name"": ""Example"", ""type"": ""url"", ""url"": ""http://a.example/"" }, " &
            "{ ""name"": ""Other"", ""type"": ""url"", ""url"": ""http://b.example/x"" }, " &
            "{ ""children"": [], ""name"": ""Folder"", ""type"": ""folder"" } ], ""name"": ""Bar"" } } }")
        ' ReadJSONDataFromFile is a non-public instance method, so it is found by reflection and
        ' invoked on a new ChromeBookmarks, with the file path as its one argument.
        Dim read = GetType(ChromeBookmarks).GetMethod("ReadJSONDataFromFile", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim marks = CType(read.Invoke(New ChromeBookmarks, {file}), List(Of Bookmark))
        ' Chrome's name field becomes the Description and its url the Url, in the order the file
        ' lists them.
        Assert.Equal({"Example", "Other"}, marks.Select(Function(b) b.Description))
        Assert.Equal({"http://a.example/", "http://b.example/x"}, marks.Select(Function(b) b.Url))
    End Sub

    <Fact>
    Public Sub ChromeBookmarksOfOtherFoldersAreLeftOut()
        Dim file = Path.GetTempFileName()
        ' A url entry is placed under the "other" root as well as the bar. Only the bookmark_bar
        ' entry may come back.
        IO.File.WriteAllText(file, "{ ""roots"": { ""bookmark_bar"": { ""children"": [ " &
            "{ ""name"": ""Example"", ""type"": ""url"", ""url"": ""http://a.example/"" } ], ""name"": ""Bar"" }, " &
            """other"": { ""children"": [ { ""name"": ""Elsewhere"", ""type"": ""url"", ""url"": ""http://c.example/"" } ] } } }")
        Dim read = GetType(ChromeBookmarks).GetMethod("ReadJSONDataFromFile", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim marks = CType(read.Invoke(New ChromeBookmarks, {file}), List(Of Bookmark))
        Assert.Equal({"Example"}, marks.Select(Function(b) b.Description))
    End Sub
End Class
