' Lays out every bookmark held by the application's bookmark logic as a bordered cell in a fixed
' five-column grid, and rebuilds that grid whenever the logic raises its change event. The handler
' is attached on load and detached on close, so a closed window stops reacting to changes. A
' dropped bookmark is turned into a flat cell index from the mouse position and handed to the
' logic's move routine. Opening a bookmark is delegated to the owning main window.
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml.XPath

Public Class BookmarksWindow

    ''' <summary>
    ''' Shared by the layout, the drop mapping and both index helpers, so all of them agree on where
    ''' a row wraps.
    ''' </summary>
    Public Const columnsNumber = 5

    Private m_rowsNumber As Integer

    Const bookMarkWidth As Integer = 150
    Const cellHeight As Integer = 30

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        ReloadItems()
        AddHandler App.Instance.m_bookmarksLogic.BookmarksChanged, AddressOf BookmarksChanged
    End Sub

    Private Sub btnClose_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub

    Protected Overrides Sub OnClosed(e As System.EventArgs)
        ' Detaching here keeps the application-wide logic from holding on to this closed window
        ' and calling ReloadItems on it.
        RemoveHandler App.Instance.m_bookmarksLogic.BookmarksChanged, AddressOf BookmarksChanged
        MyBase.OnClosed(e)
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from scratch: rows, columns and children are all cleared first, so
    ''' repeated reloads do not stack duplicates.
    ''' </summary>
    Private Sub ReloadItemsNew()

        bookmarksGrid.RowDefinitions.Clear()
        bookmarksGrid.ColumnDefinitions.Clear()
        bookmarksGrid.Children.Clear()

        ' Ceiling division: 11 bookmarks give (11 + 4) \ 5 = 3 rows, and zero bookmarks give 0
        ' rows.
        m_rowsNumber = (App.Instance.m_bookmarksLogic.Bookmarks.Count + columnsNumber - 1) \ columnsNumber

        ' Fixed width of 150 * 5 = 750 keeps the grid from stretching the columns.
        bookmarksGrid.Width = bookMarkWidth * columnsNumber

        For rowIndex As Integer = 0 To m_rowsNumber - 1 Step 1
            Dim row As New RowDefinition()
            row.Height = New GridLength(cellHeight)
            bookmarksGrid.RowDefinitions.Add(row)
        Next

        For colIndex As Integer = 0 To columnsNumber - 1 Step 1
            Dim col As New ColumnDefinition()
            col.Width = New GridLength(bookMarkWidth)
            bookmarksGrid.ColumnDefinitions.Add(col)
        Next

        Dim bookmarkIndex As Integer = 0

        For Each bookmarkItem As Bookmark In App.Instance.m_bookmarksLogic.Bookmarks

            Dim bookmarkUI As OneBookmarkUI = New OneBookmarkUI(Me, bookmarkItem, True, False)
            bookmarksGrid.Children.Add(bookmarkUI.Border)

            ' The cell comes from each bookmark's own stored column and row, not from its position
            ' in the list.
            bookmarkUI.Border.SetValue(Grid.ColumnProperty, bookmarkItem.GridColIndex)
            bookmarkUI.Border.SetValue(Grid.RowProperty, bookmarkItem.GridRowIndex)
            bookmarkUI.Border.Margin = New Thickness(5)
        Next

    End Sub

    Private Sub ReloadItemsOld()
    End Sub

    Private Sub ReloadItems()
        ReloadItemsNew()
    End Sub

    Private Sub bookmarksGrid_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
    End Sub

    Private Sub bookmarksGrid_DragEnter(sender As Object, e As DragEventArgs)
        ' Only drags that carry the BookmarkDragParam format are accepted, and they are shown as a
        ' move. Anything else is refused.
        If Not e.Data.GetDataPresent("BookmarkDragParam") Then
            e.Effects = DragDropEffects.None
        Else
            e.Effects = DragDropEffects.Move
        End If

    End Sub

    Private Sub bookmarksGrid_Drop(sender As Object, e As DragEventArgs)

        Dim param As BookmarkDragParam = e.Data.GetData("BookmarkDragParam")
        Dim dropPoint As Point = e.GetPosition(sender)
        ' Integer division maps the drop point to a cell: at X=320, Y=70 the cell is row 2, column
        ' 2, giving flat index 2*5+2 = 12.
        Dim rowIndex As Long = dropPoint.Y \ cellHeight
        Dim colIndex As Long = dropPoint.X \ bookMarkWidth
        Dim index As Long = rowIndex * columnsNumber + colIndex
        ' A drop past the last bookmark, such as index 12 with only 10 bookmarks, is passed on as
        ' -1.
        If index >= App.Instance.m_bookmarksLogic.Bookmarks.Count Then index = -1
        App.Instance.m_bookmarksLogic.MoveBookmarksInGrid(param, index)
    End Sub

    Public Sub OpenBookmark(url As String, id As Integer)
        ' Assumes Owner was set to a MainWindow. DirectCast throws if it was not.
        DirectCast(Owner, MainWindow).AddTabFromBookmark(url, id)
    End Sub

    Private Sub BookmarksChanged()
        ReloadItems()
    End Sub

    ''' <summary>
    ''' Row-major flattening, the inverse of GetGridCoordinates: row 2, column 3 gives 13.
    ''' </summary>
    Public Shared Function GetGridIndex(row As Integer, col As Integer) As Integer
        Return row * columnsNumber + col
    End Function

    ''' <summary>
    ''' Splits a flat index back into row and column: 13 gives row 2, column 3.
    ''' </summary>
    Public Shared Sub GetGridCoordinates(gridIndex As Integer, ByRef row As Integer, ByRef col As Integer)
        row = gridIndex \ columnsNumber
        col = gridIndex Mod columnsNumber
    End Sub

    Private Sub btnImport_Click(sender As Object, e As RoutedEventArgs)
        Dim msg As String
        ' A True result from the import selects the completion message. False reports that no
        ' bookmarks were found.
        If App.Instance.m_bookmarksLogic.ImportFromChrome() Then
            msg = "Completed!" & vbNewLine & "Icon will appear on bookmark when you'll click it first time"
        Else
            msg = "No Google Chrome bookmarks found."
        End If

        MessageBox.Show(msg, App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

End Class
