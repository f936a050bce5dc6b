' Keeps the in-memory list of bookmarks, which are the rows of the [Favorites] table whose Zoom
' text starts with a minus sign, and keeps it in step with the database. GetBookmarks reloads the
' list, sorts it, lays out grid cells when none are set and raises BookmarksChanged; adds, deletes
' and edits write to the database and then call it. Each bookmark carries both an OrderIndex and a
' row/column cell. MoveBookmark rewrites the first and MoveBookmarksInGrid the second, treating a
' cell as the raw index row * columnsNumber + col, and both save every bookmark before signalling.
Imports System.Data.OleDb
Imports System.Windows.Controls
Imports Microsoft.VisualBasic
Public Class BookmarksPanelLogic

#Region "Class Members"
    Private m_bookmarks As New List(Of Bookmark)
#End Region

#Region "Events and delegates"
    Public Event BookmarksChanged()
#End Region


#Region "Private Methods"
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal built by string
    ''' concatenation; Nothing is passed back unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function


    ''' <summary>
    ''' Returns the insert count from clsDB, or 0 when the URL is already a bookmark. The
    ''' description is built from the page title and the next free grid cell, Count \ columnsNumber
    ''' and Count Mod columnsNumber; with 7 bookmarks and 4 columns that is row 1, col 3.
    ''' </summary>
    Private Function Add(ByVal webView As eo.WebBrowser.WebView, ByVal domain As String) As Integer
        Dim url As String = webView.Url
        Dim description As String = Bookmark.BuildDescriptionString(webView.Title, (m_bookmarks.Count \ BookmarksWindow.columnsNumber), (m_bookmarks.Count Mod BookmarksWindow.columnsNumber))
        ' The zoom is stored negated, so a factor of 1.25 is written as -125; the leading minus is
        ' what GetBookmarks filters on to tell bookmarks from other favorites.
        Dim zoom As Double = -webView.ZoomFactor * 100
        Dim scrollX As String = webView.GetScrollOffset.X.ToString
        Dim scrollY As String = webView.GetScrollOffset.Y.ToString
        Dim nInserted As Integer = 0

        If Not CheckBookmarkExistingByAddress(url) Then

            Dim db As New clsDB
            Dim addedOn As String = DateTime.Now.ToString("MM/dd/yyyy HH:mm")
            ' An empty list makes GetMaxOrderIndex return -1000, so the first bookmark gets Qty
            ' -999.
            Dim qty As Integer = GetMaxOrderIndex() + 1
            Dim strSQL As String = "INSERT INTO [Favorites] ([Domain], [Address], [Description], [AddedOn], [Qty], [LastAccessed], [Zoom],[ScrollX],[ScrollY]) VALUES ('" + SqlText(domain) + "', '" + SqlText(url) + "', '" + SqlText(description) + "', '" + addedOn + "', " + qty.ToString + ", '" + addedOn + "', '" + zoom.ToString + "'," + scrollX + "," + scrollY + ")"
            nInserted = db.Insert(strSQL)
            GetBookmarks()
        Else
            'if already there and zoomfactor is negative - just change domain
            Dim db As New Database
            ' When the URL is already bookmarked, only the Domain of its negative-zoom row is
            ' replaced; the first matching row is used.
            Dim dt As DataTable = db.SelectDt("SELECT * FROM [Favorites] WHERE [Address]='" + SqlText(url) + "' AND Val([Zoom])<0;")
            Dim existing As New Bookmark()
            existing.Read(dt.Rows(0))
            existing.Domain = domain
            existing.Save()
        End If

        Return nInserted
    End Function


    ''' <summary>
    ''' Imports a bookmark with a fixed zoom of -100, zero scroll offsets and a single-space domain;
    ''' a URL that is already in the list is skipped silently.
    ''' </summary>
    Private Sub Add(ByVal item As Bookmark)
        Dim url As String = item.Url
        Dim description As String = Bookmark.BuildDescriptionString(item.Description, (m_bookmarks.Count \ BookmarksWindow.columnsNumber), (m_bookmarks.Count Mod BookmarksWindow.columnsNumber))
        Dim zoom As Integer = -100
        Dim scrollX As String = 0
        Dim scrollY As String = 0
        Dim nInserted As Integer = 0
        Dim domain As String = " "

        If Not CheckBookmarkExistingByAddress(url) Then

            Dim db As New clsDB
            Dim addedOn As String = DateTime.Now.ToString("MM/dd/yyyy HH:mm")
            Dim qty As Integer = GetMaxOrderIndex() + 1
            Dim strSQL As String = "INSERT INTO [Favorites] ([Domain], [Address], [Description], [AddedOn], [Qty], [LastAccessed], [Zoom],[ScrollX],[ScrollY]) VALUES ('" + SqlText(domain) + "', '" + SqlText(url) + "', '" + SqlText(description) + "', '" + addedOn + "', " + qty.ToString + ", '" + addedOn + "', '" + zoom.ToString + "'," + scrollX + "," + scrollY + ")"
            nInserted = db.Insert(strSQL)
            GetBookmarks()
        End If

    End Sub


    ''' <summary>
    ''' Builds one OneBookmarkUI for the item, adds its Border to internalPanel and returns it so
    ''' the caller can register it; the window and panel arguments are not otherwise used here.
    ''' </summary>
    Private Function AddBookmarkControls(ByVal window As MainWindow, ByVal panel As StackPanel, ByVal internalPanel As StackPanel, ByVal item As Bookmark, ByVal firstElem As Boolean) As OneBookmarkUI
        Dim b As New OneBookmarkUI(window, item, False, firstElem)
        internalPanel.Children.Add(b.Border)
        Return b
    End Function


    ''' <summary>
    ''' Returns True when any bookmark has exactly this description, comparing against the stored
    ''' description string.
    ''' </summary>
    Private Function CheckBookmarkExistingByDescription(ByVal description As String) As Boolean
        Dim bNeedToAdd As Boolean = False
        For Each b As Bookmark In m_bookmarks
            If b.Description = description Then
                bNeedToAdd = True
                Exit For
            End If
        Next
        Return bNeedToAdd
    End Function


    ''' <summary>
    ''' Returns the Idx of the first bookmark occupying the given cell, or 0 when the cell is empty.
    ''' </summary>
    Private Function GetBookmarkIdByCoords(ByVal row As Integer, ByVal col As Integer) As Integer
        Dim id As Integer = 0
        For Each b As Bookmark In m_bookmarks
            If ((b.GridRowIndex = row) And (b.GridColIndex = col)) Then
                id = b.Idx
                Exit For
            End If
        Next
        Return id
    End Function


    ''' <summary>
    ''' Returns the OrderIndex of the bookmark with this Idx, or 0 when none matches.
    ''' </summary>
    Private Function GetBookmarkOrderById(ByVal id As Integer) As Integer
        Dim order As Integer = 0
        For Each b As Bookmark In m_bookmarks
            If (b.Idx = id) Then
                order = b.OrderIndex
                Exit For
            End If
        Next
        Return order
    End Function


    ''' <summary>
    ''' Starts from -1000, so an empty list yields -1000 rather than a real order value.
    ''' </summary>
    Private Function GetMaxOrderIndex() As Integer
        Dim maxOrder As Integer = -1000
        If m_bookmarks.Count > 0 Then
            For Each b As Bookmark In m_bookmarks
                If b.OrderIndex > maxOrder Then
                    maxOrder = b.OrderIndex
                End If
            Next
        End If
        Return maxOrder
    End Function


    ''' <summary>
    ''' Runs only when every bookmark sits at row 0, col 0, which is treated as never laid out; it
    ''' then fills cells row by row in list order. With 4 columns, item 5 would go to row 1, col 1.
    ''' </summary>
    Private Sub InitRowColIndexesIfNeed()
        If m_bookmarks.Count > 0 Then
            Dim needInit As Boolean = True
            For Each b As Bookmark In m_bookmarks
                If ((b.GridColIndex <> 0) Or (b.GridRowIndex <> 0)) Then
                    needInit = False
                    Exit For
                End If
            Next
            If needInit Then
                For n = 0 To m_bookmarks.Count - 1
                    m_bookmarks(n).GridRowIndex = (n \ BookmarksWindow.columnsNumber)
                    m_bookmarks(n).GridColIndex = (n Mod BookmarksWindow.columnsNumber)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' The last dragged and target IDs passed to MoveBookmark, reset to -1 whenever the panel is
    ''' refilled.
    ''' </summary>
    Private m_prevId1 = -1
    Private m_prevId2 = -1


    ''' <summary>
    ''' Gives the bookmark the highest order value, Count - 1, and lowers by one the OrderIndex of
    ''' every bookmark that comes after it in list order, closing the gap it left.
    ''' </summary>
    Private Sub MoveBookmarkToMostRightPlace(ByVal _previousId As Integer)

        Dim order As Integer = GetBookmarkOrderById(_previousId)
        Dim pFound As Boolean = False
        For Each b As Bookmark In m_bookmarks
            If b.Idx = _previousId Then
                b.OrderIndex = m_bookmarks.Count - 1
                pFound = True
            Else
                If pFound Then
                    b.OrderIndex = b.OrderIndex - 1
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Moves the bookmark to the last cell, raw index Count - 1, and shifts every cell after its
    ''' old raw index back by one. With 5 bookmarks and the moved one at raw 1, it goes to raw 4 and
    ''' raws 2, 3 and 4 become 1, 2 and 3.
    ''' </summary>
    Private Sub MoveBookmarkToLastPlaceInGrid(ByVal _previousId As Integer, ByVal r1 As Integer, ByVal c1 As Integer)

        Dim pFound As Boolean = False
        Dim rawIndexPrev = (r1 * BookmarksWindow.columnsNumber) + c1
        For Each b As Bookmark In m_bookmarks
            If b.Idx = _previousId Then
                b.GridRowIndex = (m_bookmarks.Count - 1) \ BookmarksWindow.columnsNumber
                b.GridColIndex = (m_bookmarks.Count - 1) Mod BookmarksWindow.columnsNumber
                pFound = True
            Else
                Dim rawIndex = (b.GridRowIndex * BookmarksWindow.columnsNumber) + b.GridColIndex
                If rawIndex > rawIndexPrev Then
                    rawIndex -= 1
                    b.GridRowIndex = rawIndex \ BookmarksWindow.columnsNumber
                    b.GridColIndex = rawIndex Mod BookmarksWindow.columnsNumber
                End If
            End If
        Next

    End Sub

#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Copies a plain favorite, a row with non-negative zoom, into bookmarks by negating its zoom
    ''' and inserting it through clsFavorite. It does nothing when the address is already a
    ''' bookmark. The list is cleared first and rebuilt by GetBookmarks.
    ''' </summary>
    Public Sub AddSiteFromFavorites(ByVal address As String)
        If Not CheckBookmarkExistingByAddress(address) Then
            Dim db As New clsDB
            Dim sql As String = "SELECT * FROM [Favorites] WHERE [Address] = '" + SqlText(address) + "' AND Val([Zoom]) >= 0;"
            Dim con As New OleDbConnection(g_con_string)
            m_bookmarks.Clear()
            Dim cmd As New OleDbCommand(sql, con)
            con.Open()
            Dim rdr As OleDbDataReader = cmd.ExecuteReader
            Do While rdr.Read
                Dim bkm As New Bookmark
                bkm.Read(rdr)
                bkm.ZoomFactor = -bkm.ZoomFactor
                clsFavorite.Insert(bkm.Url, bkm.Domain, bkm.Description, bkm.ZoomFactor, bkm.ScrollX, bkm.ScrollY)
                GetBookmarks()
            Loop
            rdr.Close()
            con.Close()
            GetBookmarks()
        End If
    End Sub


    ''' <summary>
    ''' An empty URL shows a timed message and stops. Without a known domain the add is deferred
    ''' until the control reports its DOM is ready; removing the handler before adding it keeps at
    ''' most one subscription from this object.
    ''' </summary>
    Public Sub AddSiteToBookmarks(ByVal webControl As WebControlEx)
        If String.IsNullOrEmpty(webControl.WebView.Url) Then
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Please enter URL", App.Name, 262192, 0, 1000)
            Exit Sub
        End If

        If webControl.Domain = "" Then
            RemoveHandler webControl.DOMIsReadyEx, AddressOf DOMIsReadyEvent
            AddHandler webControl.DOMIsReadyEx, AddressOf DOMIsReadyEvent
        Else
            AddSiteToBookmarks2(webControl)
        End If
    End Sub


    ''' <summary>
    ''' Unsubscribes itself first, so one DOM-ready notification causes exactly one add.
    ''' </summary>
    Private Sub DOMIsReadyEvent(ByVal webControl As WebControlEx)
        RemoveHandler webControl.DOMIsReadyEx, AddressOf DOMIsReadyEvent
        AddSiteToBookmarks2(webControl)
    End Sub


    Private Sub AddSiteToBookmarks2(ByVal webControl As WebControlEx)

        Dim domain As String = webControl.Domain
        Dim nInserted As Integer = Me.Add(webControl.WebView, webControl.Domain)
        Dim sql As String = "SELECT * FROM [ReservedWebsiteVisualIdentificator] WHERE (([Domain] = '" + SqlText(domain) + "') OR ([Domain] = 'www." + SqlText(domain) + "'))"
        Dim db As New clsDB
        Dim icon As New clsIconIndicator
        icon.Domain = domain
        Dim ms As New IO.MemoryStream
        Dim favicon As System.Drawing.Image = webControl.WebView.Favicon
        If favicon Is Nothing Then
            favicon = My.Resources._4.ToBitmap
        End If

        favicon.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        icon.Icon = favicon
        Dim nInserted_ As Integer = 0
        Dim dt As DataTable = db.SelectByQuery(sql)
        If (dt.Rows.Count = 0) Then
            nInserted_ = icon.Insert()
        Else
            nInserted_ = icon.Update()
        End If
        If nInserted > 0 Then
            App.Instance.m_bookmarksLogic.GetBookmarks()
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Added to bookmarks", App.Name, 262208, 0, 1000)
        Else
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Exists in bookmarks", App.Name, 64, 0, 1000)
        End If

    End Sub


    ''' <summary>
    ''' Compares exact URL strings against the in-memory list only, so it reflects the database as
    ''' of the last GetBookmarks.
    ''' </summary>
    Public Function CheckBookmarkExistingByAddress(ByVal address As String) As Boolean
        Dim bExists As Boolean = False
        For Each b As Bookmark In m_bookmarks
            If b.Url = address Then
                bExists = True
                Exit For
            End If
        Next
        Return bExists
    End Function


    ''' <summary>
    ''' Expects the id to be in the list. Before the row is deleted, every bookmark with a higher
    ''' OrderIndex or a later cell is moved back by one. Every bookmark, the deleted one included,
    ''' is saved, and the list is then reloaded.
    ''' </summary>
    Public Sub DeteleBookmark(ByVal id As Integer)
        Dim deleted As Bookmark = Nothing
        For Each b As Bookmark In m_bookmarks
            If (b.Idx = id) Then
                deleted = b
                Exit For
            End If
        Next

        Dim rawIndex As Integer = deleted.GridRowIndex * BookmarksWindow.columnsNumber + deleted.GridColIndex

        'pretend that it does not exist anymore
        For Each b As Bookmark In m_bookmarks
            If b.OrderIndex > deleted.OrderIndex Then
                b.OrderIndex = b.OrderIndex - 1
            End If
            Dim rawIndexB As Integer = b.GridRowIndex * BookmarksWindow.columnsNumber + b.GridColIndex
            If rawIndexB > rawIndex Then
                rawIndexB = rawIndexB - 1
                b.GridRowIndex = rawIndexB \ BookmarksWindow.columnsNumber
                b.GridColIndex = rawIndexB Mod BookmarksWindow.columnsNumber
            End If
            b.Save()
        Next

        Database.DeleteBookmark(id)
        GetBookmarks()
    End Sub


    ''' <summary>
    ''' Deletes only the first bookmark whose URL and description both match.
    ''' </summary>
    Public Sub DeteleBookmark(ByVal address As String, ByVal description As String)
        For Each b As Bookmark In m_bookmarks
            If (b.Url = address) And (b.Description = description) Then
                DeteleBookmark(b.Idx)
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Rebuilds the panel from scratch, creating one control per bookmark, with the first-element
    ''' flag set only for index 0. The loop count is taken from the application-wide logic instance,
    ''' so it must match this instance's list.
    ''' </summary>
    Public Sub FillPanelWithControls(ByVal window As MainWindow, ByVal panel As StackPanel, ByVal internalPanel As StackPanel, ByVal panelUI As BookmarkPanelUI)
        internalPanel.Children.Clear()
        m_prevId1 = -1
        m_prevId2 = -1

        If m_bookmarks.Count = 0 Then
            Exit Sub
        End If

        Dim maxElems As Integer = App.Instance.m_bookmarksLogic.Bookmarks.Count
        Dim maxElemsM1 As Integer = maxElems - 1
        For n As Integer = 0 To maxElemsM1
            Dim oneBookmarsUI As OneBookmarkUI = Me.AddBookmarkControls(window, panel, internalPanel, m_bookmarks.Item(n), n = 0)
            panelUI.AddOneBookmark(oneBookmarsUI)
        Next

    End Sub


    ''' <summary>
    ''' The LIKE '-%' filter keeps only rows whose Zoom text begins with a minus sign, which Add
    ''' writes for bookmarks. Rows arrive ordered by Qty, and the list's own Sort then decides the
    ''' final order.
    ''' </summary>
    Public Sub GetBookmarks()
        Dim db As New clsDB
        'get bookmarks from DB and put them to list
        Dim sql As String = "SELECT * FROM [Favorites] WHERE [Zoom] LIKE '-%' ORDER BY [Qty];"
        Dim con As New OleDbConnection(g_con_string)
        m_bookmarks.Clear()
        Dim cmd As New OleDbCommand(sql, con)
        con.Open()
        Dim rdr As OleDbDataReader = cmd.ExecuteReader
        Do While rdr.Read
            Dim bkm As New Bookmark
            bkm.Read(rdr)
            m_bookmarks.Add(bkm)
        Loop
        rdr.Close()
        con.Close()

        m_bookmarks.Sort()
        '' initialize row, col indexes - if they were not initialized yet
        InitRowColIndexesIfNeed()
        RaiseEvent BookmarksChanged()

    End Sub


    ''' <summary>
    ''' Returns Nothing when no bookmark has this Idx.
    ''' </summary>
    Public Function GetBookmarkById(ByVal id As Integer) As Bookmark
        Dim bkm As Bookmark = Nothing
        For Each b As Bookmark In m_bookmarks
            If b.Idx = id Then
                bkm = b
                Exit For
            End If
        Next
        Return bkm
    End Function


    ''' <summary>
    ''' Chrome bookmarks are skipped when their Idx matches an existing one, and Add also skips URLs
    ''' already present. The result is True whenever Chrome returned any bookmarks, whether or not
    ''' any were added.
    ''' </summary>
    Public Function ImportFromChrome() As Boolean
        Dim cr As New ChromeBookmarks
        Dim cr_bkm As List(Of Bookmark) = cr.GetBookmarks
        For Each b As Bookmark In cr_bkm
            Dim bFound As Boolean = False
            For Each b1 As Bookmark In m_bookmarks
                If b.Idx = b1.Idx Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                Add(b)
            End If
        Next
        Return (cr_bkm.Count > 0)
    End Function


    ''' <summary>
    ''' newOrder is a target raw index, where -1 means the last cell. Dropping a bookmark on its own
    ''' cell changes nothing and raises no event.
    ''' </summary>
    Public Sub MoveBookmarksInGrid(ByVal param As BookmarkDragParam, ByVal newOrder As Integer)
        Dim _dummyId As Integer = param.ID
        Dim r1 As Integer = param.RowIndex
        Dim c1 As Integer = param.ColIndex
        Dim pRawIndexPrev As Integer = (r1 * BookmarksWindow.columnsNumber) + c1
        If (pRawIndexPrev = newOrder) Then
            Exit Sub
        End If
        If (newOrder = -1) Then
            MoveBookmarkToLastPlaceInGrid(_dummyId, r1, c1)
        Else
            Dim r2 As Integer = newOrder \ BookmarksWindow.columnsNumber
            Dim c2 As Integer = newOrder Mod BookmarksWindow.columnsNumber
            Dim _dummyId2 As Integer = GetBookmarkIdByCoords(r2, c2)

            ' Moving left from raw 5 to raw 2 shifts raws 2, 3 and 4 to 3, 4 and 5; moving right
            ' from raw 2 to raw 5 shifts raws 3, 4 and 5 to 2, 3 and 4. The dragged bookmark then
            ' takes the target cell.
            If pRawIndexPrev > newOrder Then
                For Each b As Bookmark In m_bookmarks
                    Dim rawIndex As Integer = b.GridRowIndex * BookmarksWindow.columnsNumber + b.GridColIndex
                    If ((rawIndex >= newOrder) And (rawIndex < pRawIndexPrev)) Then
                        rawIndex = rawIndex + 1
                        b.GridRowIndex = rawIndex \ BookmarksWindow.columnsNumber
                        b.GridColIndex = rawIndex Mod BookmarksWindow.columnsNumber
                    End If
                Next

            Else
                For Each b As Bookmark In m_bookmarks
                    Dim rawIndex As Integer = b.GridRowIndex * BookmarksWindow.columnsNumber + b.GridColIndex
                    If ((rawIndex > pRawIndexPrev) And (rawIndex <= newOrder)) Then
                        rawIndex = rawIndex - 1
                        b.GridRowIndex = rawIndex \ BookmarksWindow.columnsNumber
                        b.GridColIndex = rawIndex Mod BookmarksWindow.columnsNumber
                    End If
                Next
            End If

            For Each b As Bookmark In m_bookmarks
                If b.Idx = _dummyId Then
                    b.GridRowIndex = r2
                    b.GridColIndex = c2
                End If
            Next
        End If

        ' Every bookmark is saved, not only the shifted ones, before listeners are notified.
        For Each b As Bookmark In m_bookmarks
            b.Save()
        Next

        RaiseEvent BookmarksChanged()

    End Sub


    ''' <summary>
    ''' A target of -1 sends the bookmark to the end. Otherwise the dragged bookmark takes the
    ''' target's order value and the target moves one step toward the dragged one's old place.
    ''' Moving left from 5 to 2, orders 3 and 4 become 4 and 5, the dragged one gets 2 and the
    ''' target 3. Moving right from 2 to 5, orders 3 and 4 become 2 and 3, the dragged one gets 5
    ''' and the target 4.
    ''' </summary>
    Public Sub MoveBookmark(ByVal _previousId As Integer, ByVal _newId As Integer)
        If _previousId <> _newId Then

            If _newId = -1 Then
                MoveBookmarkToMostRightPlace(_previousId)
            Else
                Dim prevOrder As Integer = GetBookmarkOrderById(_previousId)
                Dim newOrder As Integer = GetBookmarkOrderById(_newId)
                If (prevOrder > newOrder) Then
                    'move to left - id1 after id2
                    For Each b As Bookmark In m_bookmarks
                        If ((b.OrderIndex > newOrder) And (b.OrderIndex < prevOrder)) Then
                            b.OrderIndex = b.OrderIndex + 1
                        End If
                    Next

                    For Each b As Bookmark In m_bookmarks
                        If b.Idx = _previousId Then
                            b.OrderIndex = newOrder
                        End If
                        If b.Idx = _newId Then
                            b.OrderIndex = b.OrderIndex + 1
                        End If
                    Next
                Else
                    'move to right - id1 after id2
                    For Each b As Bookmark In m_bookmarks
                        If ((b.OrderIndex > prevOrder) And (b.OrderIndex < newOrder)) Then
                            b.OrderIndex = b.OrderIndex - 1
                        End If
                    Next

                    For Each b As Bookmark In m_bookmarks
                        If b.Idx = _previousId Then
                            b.OrderIndex = newOrder
                        End If
                        If b.Idx = _newId Then
                            b.OrderIndex = b.OrderIndex - 1
                        End If
                    Next
                End If
            End If
            m_bookmarks.Sort()
            For Each b As Bookmark In m_bookmarks
                b.Save()
            Next

            RaiseEvent BookmarksChanged()
        End If

        ' The pair is recorded even when both IDs are equal and nothing moved.
        m_prevId1 = _previousId
        m_prevId2 = _newId
    End Sub


    ''' <summary>
    ''' Finds the first bookmark matching both old values; without a match the id stays 0. The new
    ''' description is rebuilt with the found row and column, the row is updated by ID and the list
    ''' is reloaded.
    ''' </summary>
    Public Sub UpdateValues(ByVal oldAddress As String, ByVal oldDescription As String, ByVal newAddress As String, ByVal newDescription As String)
        Dim id As Integer = 0
        Dim row As Integer = 0
        Dim col As Integer = 0
        For Each b As Bookmark In m_bookmarks
            If (b.Url = oldAddress) And (b.Description = oldDescription) Then
                id = b.Idx
                row = b.GridRowIndex
                col = b.GridColIndex
                Exit For
            End If
        Next

        Dim db As New clsDB
        Dim strSql As String = "UPDATE [Favorites] SET [Address]='" + SqlText(newAddress) + "', [Description]='" + SqlText(Bookmark.BuildDescriptionString(newDescription, row, col)) + "' WHERE [ID] = " + id.ToString + ";"
        Dim con As New OleDbConnection(g_con_string)
        db.Update(strSql)
        GetBookmarks()
    End Sub


    ''' <summary>
    ''' Strips "txtBookmark" when the name starts with it, otherwise strips a prefix of the image
    ''' prefix's length, and parses the rest; "txtBookmark42" gives 42. A remainder that is not an
    ''' integer makes Integer.Parse throw.
    ''' </summary>
    Public Shared Function GetIDFromName(ByVal name As String) As Integer

        Dim key As String = ""
        If name.StartsWith(BookmarksPanelLogic.textBlockPrefix) Then
            key = BookmarksPanelLogic.textBlockPrefix
        Else
            key = BookmarksPanelLogic.imagePrefix
        End If

        Dim id As Integer = Integer.Parse(name.Substring(key.Length))
        Return id
    End Function
#End Region


#Region "Properties"
    ''' <summary>
    ''' Returns the live list itself, so changes made by callers affect this object's state
    ''' directly.
    ''' </summary>
    Public ReadOnly Property Bookmarks() As List(Of Bookmark)
        Get
            Return m_bookmarks
        End Get
    End Property


    Public Const textBlockPrefix As String = "txtBookmark"

    Public Const imagePrefix As String = "imgBookmark"

    Public Const panelPrefix As String = "pnlBookmakr"

#End Region
End Class
