' Shows advertisements and favorite pages together in one ListView and lets the user open, edit,
' remove, bookmark and sort them. Instance keeps a single shared window, and Window_Closed clears
' it. FillListView empties the list, then adds all ad rows followed by all favorite rows, and
' sorts each group separately. Rows whose ID is negative get a pale yellow background and are
' excluded from editing and removal. Context menu handlers act on m_previousSelectedItem, which is
' captured when the menu opens and when the selection changes.
Imports EO.WebBrowser
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Text
Imports System.Windows.Media.Animation
Imports System.Windows.Ink
Imports System.ComponentModel

Public Class FavoriteWindow

    ''' <summary>
    ''' The single shared window. Instance sets it and Window_Closed resets it to Nothing, so the
    ''' next Instance call builds a new window.
    ''' </summary>
    Shared m_Favorite As FavoriteWindow
    Shared m_winHandle As IntPtr
    Private m_clsAds As clsAds
    Private m_clsFavorite As clsFavorite
    ''' <summary>
    ''' Becomes True after the first ContentRendered. Until then, Activated skips the tooltip
    ''' refresh.
    ''' </summary>
    Private m_ContentWasRendered As Boolean

    Private Shared m_Pages As ObservableCollection(Of WebPage) = New ObservableCollection(Of WebPage)

    ''' <summary>
    ''' Wraps one ad row in a ListViewItemTemplate and appends it to itemList. A null or blank Icon
    ''' leaves Icon unset. A DBNull in Address, Description, Qty, LastAccessed or ID makes the cast
    ''' throw.
    ''' </summary>
    Public Sub AddAdvertisementToListObject(itemList As List(Of ListViewItemTemplate), m_row As DataRow)
        ' Add advertisement to listview item
        Dim lvi As New ListViewItemTemplate

        Dim strIcon As String = String.Empty
        If Not IsDBNull(m_row("Icon")) Then
            strIcon = CStr(m_row("Icon"))
        End If
        If Not String.IsNullOrWhiteSpace(strIcon) Then
            lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
        End If
        lvi.Address = CStr(m_row("Address"))
        lvi.Description = CStr(m_row("Description"))
        lvi.Qty = CInt(m_row("Qty"))
        lvi.LastVisit = CDate(m_row("LastAccessed"))
        lvi.ID = CInt(m_row("ID"))

        itemList.Add(lvi)
    End Sub

    ''' <summary>
    ''' Same mapping as for ads, except that the visit time comes from the Date column and the Qty
    ''' and Date columns may be null.
    ''' </summary>
    Public Sub AddFavoritePageToListObject(itemList As List(Of ListViewItemTemplate), m_row As DataRow)
        ' Add favorite page to listview item
        Dim lvi As New ListViewItemTemplate

        Dim strIcon As String = String.Empty
        If Not IsDBNull(m_row("Icon")) Then
            strIcon = CStr(m_row("Icon"))
        End If
        If Not String.IsNullOrWhiteSpace(strIcon) Then
            lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
        End If
        lvi.Address = CStr(m_row("Address"))
        lvi.Description = CStr(m_row("Description"))
        ' IIf evaluates both branches, which works here because reading a null column returns
        ' DBNull without throwing and CInt only sees the chosen value. A null Qty becomes 0.
        lvi.Qty = CInt(IIf(m_row.IsNull("Qty"), 0, m_row("Qty")))
        ' A null Date becomes the current UTC time, so such a favorite sorts as the most recently
        ' visited.
        lvi.LastVisit = CDate(IIf(m_row.IsNull("Date"), Date.UtcNow, m_row("Date")))
        lvi.ID = CInt(m_row("ID"))

        itemList.Add(lvi)
    End Sub

    ''' <summary>
    ''' Rebuilds the whole list. Ads are always added before favorites, so they stay on top whatever
    ''' the sort, and each group is ordered by the same column and direction. The defaults give
    ''' address ascending, which is what RefreshList and the search box use.
    ''' </summary>
    Private Sub FillListView(Optional sort As SortType = SortType.SortByAddress, Optional SortOrder As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)

        ' The string key from AddSiteWindow.SortTypeToString tells the comparer which template
        ' field to compare.
        Dim SortBy As String = AddSiteWindow.SortTypeToString(sort)

        Dim itemList As New List(Of ListViewItemTemplate)
        Dim lvic As New ListViewItemTemplateComparer(SortBy, SortOrder)

        ' Clearing first keeps a refill from a refresh, search or sort from duplicating rows.
        listViewFavorite.Items.Clear()

        AddAdsToListView(lvic)
        AddFavoritePagesToListView(lvic, SortBy, SortOrder)

    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' False when no window instance exists at all.
    ''' </summary>
    Public Shared ReadOnly Property Visible As Boolean
        Get
            If IsNothing(m_Favorite) Then
                Return False
            Else
                Return m_Favorite.Visibility = Windows.Visibility.Visible
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the existing window after focusing it, leaving its owner and main window unchanged.
    ''' Otherwise it creates one sized to 90% of the owner, for example 900 by 720 for a 1000 by 800
    ''' owner. It does not display the window.
    ''' </summary>
    Public Shared Function Instance(pOwner As Window, mainWindow As MainWindow) As FavoriteWindow
        'Using the Singleton pattern we create only one instance avoiding double clicking generating more than one open window
        If Not IsNothing(m_Favorite) Then
            m_Favorite.Focus()
        Else
            m_Favorite = New FavoriteWindow() 'Sets size to As it is on app start

            With m_Favorite
                .Owner = pOwner
                .Height = pOwner.Height * 0.9
                .Width = pOwner.Width * 0.9
            End With

            ' Handlers such as btnAdd_Click and the Open and click-to-load actions use
            ' m_mainWindow, so it is set before the window is returned.
            m_Favorite.SetMainWindow(mainWindow)
        End If

        Return m_Favorite
    End Function

    Private Shared Sub Show(owner As Window)
    End Sub

    ''' <summary>
    ''' Requeries favorites through a new clsFavorite and refills at the default sort. Ads are not
    ''' reloaded; the existing m_clsAds is reused.
    ''' </summary>
    Public Sub RefreshList()
        If Not IsNothing(m_Favorite) Then
            m_Favorite.Focus()
            m_clsFavorite = New clsFavorite
            FillListView()
        End If
    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Both data objects are created here, before the first fill, because AddAdsToListView and
        ' AddFavoritePagesToListView read their tables.
        m_clsAds = New clsAds(0)  'Retrieve all ads at once
        m_clsFavorite = New clsFavorite
        FillListView()
    End Sub

    ''' <summary>
    ''' Converts every ad row, sorts the rows with the given comparer, and appends each one as a new
    ''' ListViewItem whose Content is the template.
    ''' </summary>
    Public Sub AddAdsToListView(lvic As ListViewItemTemplateComparer)
        ' Read from ad table all ads one at time

        ' Create list of ads objects
        Dim itemList As New List(Of ListViewItemTemplate)
        For Each dr As DataRow In m_clsAds.m_dataTable.Rows
            AddAdvertisementToListObject(itemList, dr)
        Next

        ' Sort list so that ads shown on top
        itemList.Sort(lvic)

        ' Write list to listview

        For i = 0 To itemList.Count - 1
            Dim lvi As New ListViewItem()

            If itemList(i).ID < 0 Then
                ' RGB 255,255,204 is the pale yellow that marks rows with a negative ID.
                lvi.Background = New SolidColorBrush(Color.FromRgb(255, 255, 204))
            End If

            ' Items.Add returns the new index, and Content is set through it on the same
            ' ListViewItem just added.
            Dim temp = listViewFavorite.Items.Add(lvi)
            listViewFavorite.Items(temp).Content = itemList(i)

        Next

        ' Clear list to save memory
        itemList.Clear()

    End Sub

    ''' <summary>
    ''' The comparer passed in is replaced by a new one built from SortBy and SortOrder. These are
    ''' the same values FillListView used, so ads and favorites follow the same ordering.
    ''' </summary>
    Public Sub AddFavoritePagesToListView(lvic As ListViewItemTemplateComparer, SortBy As String, SortOrder As ComponentModel.ListSortDirection)

        ' Read from ad table all pages one at time

        ' Create list of favorite object
        Dim itemList As New List(Of ListViewItemTemplate)
        For Each dr As DataRow In m_clsFavorite.m_DataTable.Rows
            AddFavoritePageToListObject(itemList, dr)
        Next

        ' Sort list so that ads shown on top
        lvic = New ListViewItemTemplateComparer(SortBy, SortOrder)
        itemList.Sort(lvic)

        ' Write list to listview

        For i = 0 To itemList.Count - 1
            Dim lvi As New ListViewItem()

            If itemList(i).ID < 0 Then
                lvi.Background = New SolidColorBrush(Color.FromRgb(255, 255, 204))
            End If

            Dim temp = listViewFavorite.Items.Add(lvi)
            listViewFavorite.Items(temp).Content = itemList(i)

        Next

    End Sub

    ''' <summary>
    ''' Turns the string into bytes with the system default encoding and lets BitmapImage decode
    ''' them. Freeze makes the image usable from other threads. If decoding throws, the exception is
    ''' swallowed and the same BitmapImage object is still returned.
    ''' </summary>
    Public Function GetIconFromString(strIcon As String) As System.Windows.Media.Imaging.BitmapImage
        Dim byteStream As New MemoryStream(System.Text.Encoding.Default.GetBytes(strIcon))
        Dim image As New System.Windows.Media.Imaging.BitmapImage()
        Try
            image.BeginInit()
            image.StreamSource = byteStream
            image.EndInit()
            image.Freeze()
        Catch ex As Exception
            ' image could not be restored from the database.

        End Try
        Return image
    End Function

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub chkPin_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs)
        ' Asks the main window to add its current page. This window's list is not refilled here.
        m_mainWindow.AddSiteToFavorites(m_mainWindow.CurrPage)
    End Sub

    ''' <summary>
    ''' Together with m_LastHeaderClick, remembers the last sort so a second click on the same
    ''' header reverses it.
    ''' </summary>
    Private m_LastDirection As ListSortDirection = ListSortDirection.Ascending
    Private m_LastHeaderClick As GridViewColumnHeader

    ''' <summary>
    ''' Sorts the list when a column header is clicked. Clicking Address three times gives
    ''' ascending, then descending, then ascending. Clicking a different header always starts
    ''' ascending.
    ''' </summary>
    Private Sub listViewFavoriteGrid_Click(sender As Object, e As RoutedEventArgs)
        Dim currHeader As GridViewColumnHeader = Nothing
        Try
            ' Only clicks that originate on a column header are handled. Clicks from any other
            ' source leave currHeader as Nothing, and nothing happens.
            If e.OriginalSource.GetType().ToString() = "System.Windows.Controls.GridViewColumnHeader" Then
                currHeader = CType(e.OriginalSource, GridViewColumnHeader)
            Else
                currHeader = currHeader
            End If
        Catch ex As Exception
            Return
        End Try
        If (currHeader IsNot Nothing) AndAlso (currHeader.Column IsNot Nothing) Then

            Dim currHeaderName As String = CStr(currHeader.Column.Header)

            Dim currSortDirection As ListSortDirection

            ' For the padding header, no direction is computed, so currSortDirection keeps its
            ' default value, Ascending.
            If currHeader.Role <> GridViewColumnHeaderRole.Padding Then
                If currHeader IsNot m_LastHeaderClick Then
                    currSortDirection = ListSortDirection.Ascending
                    m_LastDirection = currSortDirection
                Else
                    If m_LastDirection = ListSortDirection.Ascending Then
                        currSortDirection = ListSortDirection.Descending
                    Else
                        currSortDirection = ListSortDirection.Ascending
                    End If
                    m_LastDirection = currSortDirection
                End If
            End If

            Select Case CStr(currHeaderName)
                ' The ID header only sets the local direction and does not refill the list.
                Case "ID"
                    currSortDirection = ListSortDirection.Descending
                Case "Address"
                    FillListView(SortType.SortByAddress, currSortDirection)
                Case "Description"
                    FillListView(SortType.SortByDescription, currSortDirection)

                Case "Last Visited"
                    FillListView(SortType.SortByLastVisitDate, currSortDirection)
                Case "Qty"
                    FillListView(SortType.SortByQty, currSortDirection)

            End Select
            ' Update last clicked header
            m_LastHeaderClick = currHeader
        End If
    End Sub

    ''' <summary>
    ''' Every key release reapplies the trimmed search text and refills at the default sort. Any
    ''' column sort chosen earlier is dropped.
    ''' </summary>
    Private Sub txtSearch_KeyUp(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyUp
        m_clsFavorite.SearchTxt(txtSearch.Text.Trim)
        FillListView()
    End Sub

    Private Sub chkPin_Checked(sender As Object, e As RoutedEventArgs) Handles chkPin.Checked
        Me.Topmost = True
    End Sub

    Private Sub chkPin_Unchecked(sender As Object, e As RoutedEventArgs) Handles chkPin.Unchecked
        Me.Topmost = False
    End Sub

    Private Sub Window_Closed(sender As Object, e As EventArgs)
        m_Favorite = Nothing
    End Sub

    ''' <summary>
    ''' Opens the editor for the item captured when the menu opened, not for the menu's
    ''' PlacementTarget. Rows with a negative ID are ignored, and nothing happens if no item was
    ''' captured.
    ''' </summary>
    Private Sub EditFavoriteContextMenu_Click(sender As Object, e As RoutedEventArgs) Handles EditFavoriteContextMenu.Click

        Dim clickedMenuItem As MenuItem = sender
        Dim clickedContextMenu As ContextMenu = clickedMenuItem.Parent
        Dim clickedListView As ListView = clickedContextMenu.PlacementTarget
        Dim favoriteItem As ListViewItemTemplate = Nothing

        If m_previousSelectedItem IsNot Nothing Then
            favoriteItem = m_previousSelectedItem.Content
            If favoriteItem.ID < 0 Then
                Exit Sub
            End If

            Dim edit As FavoriteEdit = New FavoriteEdit
            edit.SetID(favoriteItem.ID)
            edit.Show(Me)
        End If
    End Sub

    Private m_mainWindow As MainWindow = Nothing

    ''' <summary>
    ''' Asks for confirmation, showing the item's address. On Yes it deletes the record by ID and
    ''' reloads the list. Rows with a negative ID are left untouched.
    ''' </summary>
    Private Sub RemoveFavoriteContextMenu_Click(sender As Object, e As RoutedEventArgs) Handles RemoveContextMenu.Click
        Me.ContextMenu.IsOpen = False

        Dim clickedMenuItem As MenuItem = sender
        Dim clickedContextMenu As ContextMenu = clickedMenuItem.Parent
        Dim clickedListView As ListView = clickedContextMenu.PlacementTarget
        Dim favoriteItem As ListViewItemTemplate = Nothing

        If m_previousSelectedItem Is Nothing Then
            MessageBox.Show(Me, "No item is selected", "Removing an item", MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            favoriteItem = m_previousSelectedItem.Content
            If favoriteItem.ID < 0 Then
                Exit Sub
            End If

            Dim name As String = favoriteItem.Address
            Dim fav As New clsFavorite
            Dim result As MessageBoxResult = MessageBox.Show("Do you want to delete '" & name & "' ?", "Alert", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If result = MessageBoxResult.Yes Then
                fav.DeleteByID(favoriteItem.ID)
                RefreshList()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Closes the menu and returns focus to the shared window instance.
    ''' </summary>
    Private Sub CancelFavoriteContextMenu_Click(sender As Object, e As RoutedEventArgs) Handles CancelFavoriteContextMenu.Click
        Dim clickedMenuItem As MenuItem = sender
        Dim clickedContextMenu As ContextMenu = clickedMenuItem.Parent
        clickedContextMenu.IsOpen = False
        clickedContextMenu.Visibility = Windows.Visibility.Visible
        m_Favorite.Focus()
    End Sub

    ''' <summary>
    ''' Opens the captured item's address in a new main-window tab. Unlike Edit and Remove, this
    ''' also works for rows with a negative ID.
    ''' </summary>
    Private Sub OpenSiteFavoriteContextMenu_Click(sender As Object, e As RoutedEventArgs) Handles OpenSiteContextMenu.Click
        Me.ContextMenu.IsOpen = False
        Dim clickedMenuItem As MenuItem = sender
        Dim clickedContextMenu As ContextMenu = clickedMenuItem.Parent
        Dim clickedlistView As ListView = clickedContextMenu.PlacementTarget
        Dim favoriteItem As ListViewItemTemplate = Nothing

        If m_previousSelectedItem Is Nothing Then
            Exit Sub
        End If

        favoriteItem = CType(m_previousSelectedItem.Content, ListViewItemTemplate)
        Dim url As String = favoriteItem.Address
        m_mainWindow.AddTab(url, Nothing, True)

    End Sub

    Private Sub ListViewItem_PreviewMouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs)
        ' A plain click opens the row clicked. A Ctrl or Shift click, which selects several rows, does nothing.
        If Keyboard.Modifiers = ModifierKeys.None Then
            Dim favoriteItem As ListViewItemTemplate = Nothing
            favoriteItem = CType(CType(sender, ListViewItem).Content, ListViewItemTemplate)
            Dim strURL As String = favoriteItem.Address

            Dim pageCollection As New Collection(Of SavedTab)

            ' Looks up saved tab settings for the address. An empty Url means no saved record
            ' exists, so the page is loaded with the address and a zoom factor of 100.
            Dim page As SavedTab = clsFavorite.GetFavoritePageParams(strURL)
            If page.Url = "" Then
                'Site has no record in SavedTabs.db. Add it.
                page.Url = strURL
                page.ZoomFactor = 100
            End If

            pageCollection.Add(page)
            ' Hands a collection holding this single page to the main window's tab loader.
            m_mainWindow.LoadTabs(pageCollection, False)
        End If

    End Sub


    ''' <summary>
    ''' The last selected ListViewItem. Context menu actions read it, so they still know the target
    ''' after the selection is cleared.
    ''' </summary>
    Dim m_previousSelectedItem As ListViewItem


    ''' <summary>
    ''' Clears the captured item first, so with no selection Edit does nothing and Remove reports
    ''' that no item is selected. The menu entries at positions 2 and 4 are disabled as soon as any
    ''' selected row has a negative ID, and enabled otherwise. Only the first selected item is
    ''' captured.
    ''' </summary>
    Private Sub listViewFavorite_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles listViewFavorite.ContextMenuOpening
        m_previousSelectedItem = Nothing
        Dim myListView As ListView = CType(sender, ListView)
        Dim myContextMenu As ContextMenu = myListView.ContextMenu
        Dim favoriteItem As ListViewItemTemplate = Nothing

        If myListView.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        For i = 0 To myListView.SelectedItems.Count - 1
            favoriteItem = myListView.SelectedItems(i).Content
            If favoriteItem.ID < 0 Then
                myListView.ContextMenu.Items(2).IsEnabled = False
                myListView.ContextMenu.Items(4).IsEnabled = False
                Exit For
            End If
            myListView.ContextMenu.Items(2).IsEnabled = True
            myListView.ContextMenu.Items(4).IsEnabled = True
        Next

        m_previousSelectedItem = myListView.SelectedItem

    End Sub


    Private Sub Window_GotFocus(sender As Object, e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Once the window has rendered, each activation re-syncs the tooltips with the global setting.
    ''' </summary>
    Private Sub Favorite_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated

        ' Make sure that the 'LeftButton' MouseCapture is removed
        ' when the window is activated

        ReleaseAllMouseCaptures()


        If m_ContentWasRendered Then SwitchTooltipsVisibility()
    End Sub

    Private m_TooltipsVisible As Boolean

    ''' <summary>
    ''' The first render always applies the tooltip state, then enables the activation check.
    ''' </summary>
    Private Sub Favorite_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ContentRendered

        SwitchTooltipsVisibility()
        m_ContentWasRendered = True

    End Sub

    ''' <summary>
    ''' Syncs the tooltips of btnAdd and txtSearch with the global description setting. The static
    ''' flag is per window instance, so the first call always applies the setting. Later calls
    ''' return early when m_TooltipsVisible already equals the setting, for example True and True.
    ''' After the setting changes to False, the next call disables both tooltips.
    ''' </summary>
    Public Sub SwitchTooltipsVisibility()
        Static contentrenderwaslast As Boolean
        If contentrenderwaslast Then
            If m_TooltipsVisible = GlobalVariables.g_boDisplayTextDescriptionsUnderButtons Then
                Return
            End If
        Else
            contentrenderwaslast = True
        End If

        If ToolTipService.GetIsEnabled(btnAdd) <> GlobalVariables.g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(btnAdd, GlobalVariables.g_boDisplayTextDescriptionsUnderButtons)
        End If
        If ToolTipService.GetIsEnabled(txtSearch) <> GlobalVariables.g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(txtSearch, GlobalVariables.g_boDisplayTextDescriptionsUnderButtons)
        End If

        ' Keep track of the current value of GlobalVariables.g_boDisplayTextDescriptionsUnderButtons
        m_TooltipsVisible = GlobalVariables.g_boDisplayTextDescriptionsUnderButtons

    End Sub

    Private Sub Favorite_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LocationChanged

        ' Any dangling 'LeftButton MouseCapture' is removed in the Activated-event handler

    End Sub

    Public Sub ReleaseAllMouseCaptures()
    End Sub



    ''' <summary>
    ''' Must be called before any action that uses the main window. Instance does this when it
    ''' creates the window.
    ''' </summary>
    Public Sub SetMainWindow(mainWindow As MainWindow)
        m_mainWindow = mainWindow
    End Sub

    ''' <summary>
    ''' When the selection becomes empty, the last selected item is put back, so a deselecting click
    ''' does not lose the context menu target. Otherwise the new selection is remembered.
    ''' </summary>
    Private Sub listViewFavorite_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles listViewFavorite.SelectionChanged
        If listViewFavorite.SelectedIndex = -1 Then
            listViewFavorite.SelectedItem = m_previousSelectedItem
        Else
            m_previousSelectedItem = listViewFavorite.SelectedItem
        End If
    End Sub


    ''' <summary>
    ''' Reads the current SelectedItem rather than m_previousSelectedItem and passes its address to
    ''' the app-wide bookmarks logic.
    ''' </summary>
    Private Sub AddToBookmarksFavoriteContextMenu_Click(sender As Object, e As RoutedEventArgs) Handles AddToBookmarksContextMenu.Click
        If Not listViewFavorite.SelectedIndex = -1 Then

            Dim favoriteItem As ListViewItemTemplate = listViewFavorite.SelectedItem.Content

            App.Instance.m_bookmarksLogic.AddSiteFromFavorites(favoriteItem.Address)

        End If
    End Sub

End Class
