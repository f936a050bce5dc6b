' Shows one start-page window that lists favorite, recent and frequent sites in three list views,
' and puts ad entries at the top of each list. Instance creates the window or refocuses the open
' one, and Window_Closed clears the shared reference so the next call builds a new one.
' Window_Loaded must create the ads, favorite, recent and frequent data objects before any Fill
' method runs, because every fill reads them. Header clicks and search keystrokes rebuild a whole
' list in a new order. Double-clicks open an address in a tab of the owning MainWindow, and hover
' or focus events highlight one panel.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class AddSiteWindow
    ''' <summary>
    ''' The single open instance, or Nothing once the window has closed; Instance, RefreshList, Max
    ''' and the cancel-menu handlers all go through it.
    ''' </summary>
    Private Shared m_AddSite As AddSiteWindow
    Private Shared m_winHandle As IntPtr
    Private m_clsAds As clsAds
    Private m_clsFavorite As clsFavorite
    Private m_clsRecent As clsRecent
    Private m_clsFequent As clsFrequent
    ''' <summary>
    ''' Stays False until the first ContentRendered, so Activated does not sync tooltips before the
    ''' controls exist on screen.
    ''' </summary>
    Private m_ContentWasRendered As Boolean
    Private Shared m_Pages As New ObservableCollection(Of WebPage)
    ''' <summary>
    ''' One header reference shared by all three header-click handlers. A header from another list
    ''' never matches it, so switching lists always restarts at Descending.
    ''' </summary>
    Private m_LastHeaderClick As GridViewColumnHeader
    Private m_LastHeaderClickRecent As GridViewColumnHeader
    Private m_LastDirectionRecent As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Descending
    Private m_LastHeaderClickFrequent As GridViewColumnHeader
    Private m_LastDirectionFrequent As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Descending
    ''' <summary>
    ''' Caches the tooltip setting last applied, so SwitchTooltipsVisibility can skip work when the
    ''' global flag has not changed.
    ''' </summary>
    Private m_TooltipsVisible As Boolean
    Private m_mainWindow As MainWindow
    ''' <summary>
    ''' Turns rows with Icon, Expr1, Description, Qty and Date columns into templates, sorts them
    ''' with the given comparer and appends one ListViewItem per template. A missing or blank Icon
    ''' leaves the template without an image, and a null Description is skipped rather than
    ''' converted.
    ''' </summary>
    Private Sub FillList(itemList As List(Of ListViewItemTemplate), lvic As ListViewItemTemplateComparer, lstView As ListView, rowCollection As DataRowCollection)
        For Each R As DataRow In rowCollection
            Dim lvi As New ListViewItemTemplate
            Dim strIcon As String = String.Empty
            If Not IsDBNull(R("Icon")) Then strIcon = R("Icon")
            If Not String.IsNullOrWhiteSpace(strIcon) Then lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
            lvi.Address = CStr(R("Expr1"))
            If Not IsDBNull(R("Description")) Then lvi.Description = CStr(R("Description"))
            lvi.Qty = CInt(R("Qty"))
            lvi.LastVisit = CDate(R("Date"))
            itemList.Add(lvi)
        Next
        ' Sorting happens before any item is added, so the list shows the rows in comparer order
        ' without a view-level sort.
        itemList.Sort(lvic)
        For i = 0 To itemList.Count - 1
            Dim li As New ListViewItem
            ' Entries with a negative ID get a pale yellow background (RGB 255, 255, 204), which
            ' sets them apart from ordinary rows.
            If itemList(i).ID < 0 Then
                li.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(
                    CByte(255), CByte(255), CByte(204)))
            End If
            Dim cnt As Integer = listViewFrequent.Items.Add(li)
            listViewFrequent.Items(cnt).Content = itemList(i)
        Next
    End Sub
    ''' <summary>
    ''' Rebuilds the favorites list. The ads are sorted and added first, then the favorites are
    ''' sorted separately and appended below them, so ads never mix with favorites whatever the sort
    ''' column.
    ''' </summary>
    Private Sub FillListViewFavorite(Optional SortBy As SortType = SortType.SortByAddress, Optional SortOrder As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
        Dim itemList As New List(Of ListViewItemTemplate)
        Dim lvic As New ListViewItemTemplateComparer(SortTypeToString(SortBy), SortOrder)
        listViewFavorite.Items.Clear()
        ' FillListWithAds adds its ads to the list and clears itemList, so the same list starts
        ' empty for the favorite rows.
        FillListWithAds(itemList, lvic, listViewFavorite)
        For Each R As DataRow In m_clsFavorite.m_DataTable.Rows()
            Dim lvi As New ListViewItemTemplate
            Dim strIcon As String = String.Empty
            If Not IsDBNull(R("Icon")) Then strIcon = R("Icon")
            If Not String.IsNullOrWhiteSpace(strIcon) Then lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
            lvi.Address = CStr(R("Address"))
            lvi.Description = CStr(R("Description"))
            ' A null Qty counts as 0 and a null Date becomes a fixed default date, so favorites
            ' that were never visited still sort without conversion errors.
            If R.IsNull("Qty") Then
                lvi.Qty = 0
            Else
                lvi.Qty = CInt(R("Qty"))
            End If
            If R.IsNull("Date") Then
                lvi.LastVisit = New Date(2017, 1, 1)
            Else
                lvi.LastVisit = CDate(R("Date"))
            End If
            lvi.ID = CInt(R("ID"))
            ' Rows whose Zoom text begins with a minus sign are left out of the list.
            If Not R("Zoom").ToString.StartsWith("-") Then
                itemList.Add(lvi)
            End If
        Next
        itemList.Sort(lvic)
        For i = 0 To itemList.Count - 1
            Dim li As New ListViewItem
            If itemList(i).ID < 0 Then
                li.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(
                    CByte(255), CByte(255), CByte(204)))
            End If
            Dim cnt As Integer = listViewFavorite.Items.Add(li)
            listViewFavorite.Items(cnt).Content = itemList(i)
        Next
    End Sub
    ''' <summary>
    ''' Same two-stage build as the favorites list (ads first, then frequent rows), but it reads the
    ''' Expr1 column for the address and never sets ID from the row.
    ''' </summary>
    Private Sub FillListViewFrequent(Optional SortBy As SortType = SortType.SortByAddress, Optional SortOrder As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
        Dim itemList As New List(Of ListViewItemTemplate)
        Dim lvic As New ListViewItemTemplateComparer(SortTypeToString(SortBy), SortOrder)
        listViewFrequent.Items.Clear()
        FillListWithAds(itemList, lvic, listViewFrequent)
        ' Qty and Date are converted without a DBNull check, so the frequent data table must
        ' supply both for every row.
        For Each R As DataRow In m_clsFequent.m_dataTable.Rows()
            Dim lvi As New ListViewItemTemplate
            Dim strIcon As String = String.Empty
            If Not IsDBNull(R("Icon")) Then strIcon = R("Icon")
            If Not String.IsNullOrWhiteSpace(strIcon) Then lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
            lvi.Address = CStr(R("Expr1"))
            If Not IsDBNull(R("Description")) Then lvi.Description = CStr(R("Description"))
            lvi.Qty = CInt(R("Qty"))
            lvi.LastVisit = CDate(R("Date"))
            itemList.Add(lvi)
        Next
        itemList.Sort(lvic)
        For i = 0 To itemList.Count - 1
            Dim li As New ListViewItem
            If itemList(i).ID < 0 Then
                li.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(
                    CByte(255), CByte(255), CByte(204)))
            End If
            Dim cnt As Integer = listViewFrequent.Items.Add(li)
            listViewFrequent.Items(cnt).Content = itemList(i)
        Next
    End Sub
    ''' <summary>
    ''' Same two-stage build as the frequent list, using the recent data table. Window_Loaded and
    ''' RefreshList call it with LastVisitDate descending, so the newest visits come first.
    ''' </summary>
    Private Sub FillListViewRecent(Optional SortBy As SortType = SortType.SortByAddress, Optional SortOrder As ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending)
        Dim itemList As New List(Of ListViewItemTemplate)
        Dim lvic As New ListViewItemTemplateComparer(SortTypeToString(SortBy), SortOrder)
        listViewRecent.Items.Clear()
        FillListWithAds(itemList, lvic, listViewRecent)
        For Each R As DataRow In m_clsRecent.m_dataTable.Rows()
            Dim lvi As New ListViewItemTemplate
            Dim strIcon As String = String.Empty
            If Not IsDBNull(R("Icon")) Then strIcon = R("Icon")
            If Not String.IsNullOrWhiteSpace(strIcon) Then lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
            lvi.Address = CStr(R("Expr1"))
            If Not IsDBNull(R("Description")) Then lvi.Description = CStr(R("Description"))
            lvi.Qty = CInt(R("Qty"))
            lvi.LastVisit = CDate(R("Date"))
            itemList.Add(lvi)
        Next
        itemList.Sort(lvic)
        For i = 0 To itemList.Count - 1
            Dim li As New ListViewItem
            If itemList(i).ID < 0 Then
                li.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(
                    CByte(255), CByte(255), CByte(204)))
            End If
            Dim cnt As Integer = listViewRecent.Items.Add(li)
            listViewRecent.Items(cnt).Content = itemList(i)
        Next
        ' Clears the temporary list once its items are in the view; the templates stay alive as
        ' the content of the list items.
        itemList.Clear()
    End Sub
    ''' <summary>
    ''' Appends every ad row to lstView in comparer order and then clears itemList, so the caller
    ''' can reuse the same list for its own rows. Because m_clsAds is never searched or recreated,
    ''' ads appear whatever the search text.
    ''' </summary>
    Private Sub FillListWithAds(itemList As List(Of ListViewItemTemplate), lvic As ListViewItemTemplateComparer, lstView As ListView)
        For Each R As DataRow In m_clsAds.m_dataTable.Rows()
            Dim lvi As New ListViewItemTemplate
            Dim strIcon As String = String.Empty
            If Not IsDBNull(R("Icon")) Then strIcon = R("Icon")
            If Not String.IsNullOrWhiteSpace(strIcon) Then lvi.Icon = ImageTools.Base64StringToWPFImage(strIcon)
            lvi.Address = Replace(Replace(CStr(R("Address")), "https://", ""), "http://", "")
            lvi.Description = CStr(R("Description"))
            lvi.Qty = CInt(R("Qty"))
            lvi.LastVisit = CDate(R("LastAccessed"))
            lvi.ID = CInt(R("ID"))
            itemList.Add(lvi)
        Next
        itemList.Sort(lvic)
        For i = 0 To itemList.Count - 1
            Dim li As New ListViewItem
            If itemList(i).ID < 0 Then
                li.Background = New SolidColorBrush(System.Windows.Media.Color.FromRgb(
                    CByte(255), CByte(255), CByte(204)))
            End If
            Dim cnt As Integer = lstView.Items.Add(li)
            lstView.Items(cnt).Content = itemList(i)
        Next
        itemList.Clear()
    End Sub
    ''' <summary>
    ''' Does nothing unless a window instance exists. The ads object is reused, while the other
    ''' three data objects are replaced with new instances before all three lists are refilled in
    ''' their default orders.
    ''' </summary>
    Public Sub RefreshList()
        If IsNothing(m_AddSite) Then Exit Sub
        m_AddSite.Focus()
        m_clsFavorite = New clsFavorite
        m_clsRecent = New clsRecent
        m_clsFequent = New clsFrequent
        FillListViewFavorite(SortType.SortByAddress, ComponentModel.ListSortDirection.Ascending)
        FillListViewRecent(SortType.SortByLastVisitDate, ComponentModel.ListSortDirection.Descending)
        FillListViewFrequent(SortType.SortByQty, ComponentModel.ListSortDirection.Descending)
    End Sub
    ''' <summary>
    ''' Maps a SortType to the property name the comparer sorts on. Any value not listed returns an
    ''' empty string.
    ''' </summary>
    Public Shared Function SortTypeToString(ByVal pSortType As SortType) As String
        Dim result As String = ""
        Select Case pSortType
            Case SortType.SortByAddress
                result = "Address"
            Case SortType.SortByDescription
                result = "Description"
            Case SortType.SortByLastVisitDate
                result = "LastVisitDate"
            Case SortType.SortByID
                result = "ID"
            Case SortType.SortByQty
                result = "Qty"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Sets the three panel captions in code after the XAML is loaded.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        lblRecent.Content = "Recent"
        lblFrequent.Content = "Frequent"
        lblFavorite.Content = "Favorite"
    End Sub
    ''' <summary>
    ''' Opens a new window owned by pOwner, kept out of the taskbar and sized to 90% of the owner.
    ''' If a window is already open, it is focused and returned instead.
    ''' For example, a 1000 x 700 owner gives 900 x 630.
    ''' </summary>
    Public Shared Function Instance(pOwner As Window) As AddSiteWindow
        If Not IsNothing(m_AddSite) Then
            m_AddSite.Focus()
            Return m_AddSite
        End If
        m_AddSite = New AddSiteWindow
        m_AddSite.Owner = pOwner
        ' Stored as MainWindow, so the owner passed in must be a MainWindow at runtime for this
        ' conversion to succeed; Max reads this field.
        m_AddSite.m_mainWindow = pOwner
        m_AddSite.ShowInTaskbar = False
        m_AddSite.Height = pOwner.Height * 0.9
        m_AddSite.Width = pOwner.Width * 0.9
        m_AddSite.Show()
        Return m_AddSite
    End Function
    ''' <summary>
    ''' An empty shared overload. Instance calls the parameterless Show inherited from Window, which
    ''' does open the window.
    ''' </summary>
    Private Shared Overloads Sub Show(wndOwner As Window)
    End Sub
    ''' <summary>
    ''' Restores a maximized or minimized window and resets only its height, to 90% of the main
    ''' window's actual height. For example, 800 gives 720, and the width stays as it was.
    ''' </summary>
    Public Sub Max()
        If IsNothing(m_AddSite) Then Exit Sub
        m_AddSite.WindowState = WindowState.Normal
        m_AddSite.Height = m_mainWindow.ActualHeight * 0.9
    End Sub
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Close()
    End Sub
    Private Sub chkPin_Click(sender As Object, e As RoutedEventArgs)

    End Sub
    ''' <summary>
    ''' Relies on the owner being a MainWindow. It adds the owner's current page to favorites and
    ''' then rebuilds all lists so the new favorite appears.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As RoutedEventArgs)
        Dim mainWnd As MainWindow = TryCast(Owner, MainWindow)
        mainWnd.AddSiteToFavorites(mainWnd.CurrPage)
        RefreshList()
    End Sub
    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub Window_Closing(sender As Object, e As CancelEventArgs)
    End Sub
    ''' <summary>
    ''' Replaces the sort descriptions on the default collection view of the list's ItemsSource. Any
    ''' exception, such as one thrown when the list has no ItemsSource, is ignored.
    ''' </summary>
    Private Sub Sort(ByVal sortBy As String, ByVal direction As ComponentModel.ListSortDirection, lstView As ListView)

        Try
            CollectionViewSource.GetDefaultView(lstView.ItemsSource).SortDescriptions.Clear()
            CollectionViewSource.GetDefaultView(lstView.ItemsSource).SortDescriptions.Add(New SortDescription(sortBy, direction))

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sorts the favorites list by the clicked column. Clicking a new header sorts Descending, and
    ''' each further click on the same header flips the direction, so Qty, Qty, Qty gives
    ''' Descending, Ascending, Descending.
    ''' </summary>
    Private Sub listViewFavorite_Click(sender As Object, e As RoutedEventArgs)
        Dim lvc As String
        Dim lvh As GridViewColumnHeader
        Dim direction As ComponentModel.ListSortDirection
        Static m_LastDirectionFavorite As ComponentModel.ListSortDirection

        Try
            ' A click whose source is not a column header, or whose header has no readable column
            ' caption, throws here and ends the handler without sorting.
            lvh = CType(e.OriginalSource, GridViewColumnHeader)
            lvc = CStr(lvh.Column.Header)
        Catch ex As Exception
            Exit Sub
        End Try


        If Not lvh Is Nothing Then
            If lvh.Role <> GridViewColumnHeaderRole.Padding Then
                ' Padding headers skip this block and keep the default Ascending direction.
                If lvh IsNot m_LastHeaderClick Then
                    direction = ComponentModel.ListSortDirection.Descending
                    m_LastDirectionFavorite = direction
                Else
                    If m_LastDirectionFavorite = ComponentModel.ListSortDirection.Ascending Then
                        direction = ComponentModel.ListSortDirection.Descending
                        m_LastDirectionFavorite = direction
                    Else
                        direction = ComponentModel.ListSortDirection.Ascending
                        m_LastDirectionFavorite = direction
                    End If
                End If
            End If
            ' Cases match the column captions exactly, including "Last Visited". A caption not
            ' listed here rebuilds nothing.
            Select Case lvc
                Case "ID"
                    ' ID always sorts Descending, whatever the toggled direction.
                    direction = ComponentModel.ListSortDirection.Descending
                    FillListViewFavorite(SortType.SortByID, direction)
                Case "Address"
                    FillListViewFavorite(SortType.SortByAddress, direction)
                Case "Description"
                    FillListViewFavorite(SortType.SortByDescription, direction)
                Case "Last Visited"
                    FillListViewFavorite(SortType.SortByLastVisitDate, direction)
                Case "Qty"
                    FillListViewFavorite(SortType.SortByQty, direction)
            End Select
            ' Recorded even for captions that matched no case, so the next click on this header
            ' toggles.
            m_LastHeaderClick = lvh
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as the favorites header handler, but refills the frequent list.
    ''' </summary>
    Private Sub listViewFrequent_Click(sender As Object, e As RoutedEventArgs)
        Dim lvc As String
        Dim lvh As GridViewColumnHeader
        Dim direction As ComponentModel.ListSortDirection
        ' This static local hides the field of the same name inside this method, so the field
        ' itself is not read or changed here.
        Static m_LastDirectionFrequent As ComponentModel.ListSortDirection

        Try
            lvh = CType(e.OriginalSource, GridViewColumnHeader)
            lvc = CStr(lvh.Column.Header)
        Catch ex As Exception
            Exit Sub
        End Try


        If Not lvh Is Nothing Then
            If lvh.Role <> GridViewColumnHeaderRole.Padding Then
                If lvh IsNot m_LastHeaderClick Then
                    direction = ComponentModel.ListSortDirection.Descending
                    m_LastDirectionFrequent = direction
                Else
                    If m_LastDirectionFrequent = ComponentModel.ListSortDirection.Ascending Then
                        direction = ComponentModel.ListSortDirection.Descending
                        m_LastDirectionFrequent = direction
                    Else
                        direction = ComponentModel.ListSortDirection.Ascending
                        m_LastDirectionFrequent = direction
                    End If
                End If
            End If
            Select Case lvc
                Case "ID"
                    direction = ComponentModel.ListSortDirection.Descending
                    FillListViewFrequent(SortType.SortByID, direction)
                Case "Address"
                    FillListViewFrequent(SortType.SortByAddress, direction)
                Case "Description"
                    FillListViewFrequent(SortType.SortByDescription, direction)
                Case "Last Visited"
                    FillListViewFrequent(SortType.SortByLastVisitDate, direction)
                Case "Qty"
                    FillListViewFrequent(SortType.SortByQty, direction)
            End Select
            m_LastHeaderClick = lvh
        End If
    End Sub
    ''' <summary>
    ''' Works the same way as the favorites header handler, but refills the recent list. The header
    ''' caption is assigned to a String by implicit conversion.
    ''' </summary>
    Private Sub listViewRecent_Click(sender As Object, e As RoutedEventArgs)
        Dim lvc As String
        Dim lvh As GridViewColumnHeader
        Dim direction As ComponentModel.ListSortDirection
        ' This static local hides the field of the same name, so the field's initial Descending
        ' value has no effect here.
        Static m_LastDirectionRecent As ComponentModel.ListSortDirection

        Try
            lvh = DirectCast(e.OriginalSource, GridViewColumnHeader)
            lvc = lvh.Column.Header
        Catch ex As Exception
            Exit Sub
        End Try

        If Not lvh Is Nothing Then
            If lvh.Role <> GridViewColumnHeaderRole.Padding Then
                If lvh IsNot m_LastHeaderClick Then
                    direction = ComponentModel.ListSortDirection.Descending
                    m_LastDirectionRecent = direction
                Else
                    If m_LastDirectionRecent = ComponentModel.ListSortDirection.Ascending Then
                        direction = ComponentModel.ListSortDirection.Descending
                        m_LastDirectionRecent = direction
                    Else
                        direction = ComponentModel.ListSortDirection.Ascending
                        m_LastDirectionRecent = direction
                    End If
                End If
            End If

            Select Case lvc
                Case "ID"
                    direction = ComponentModel.ListSortDirection.Descending
                    FillListViewRecent(SortType.SortByID, direction)
                Case "Address"
                    FillListViewRecent(SortType.SortByAddress, direction)
                Case "Description"
                    FillListViewRecent(SortType.SortByDescription, direction)
                Case "Last Visited"
                    FillListViewRecent(SortType.SortByLastVisitDate, direction)
                Case "Qty"
                    FillListViewRecent(SortType.SortByQty, direction)
            End Select
            m_LastHeaderClick = lvh
        End If
    End Sub
    ''' <summary>
    ''' Clearing the shared reference lets the next Instance call build a new window instead of
    ''' focusing the closed one.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs)
        m_AddSite = Nothing
    End Sub
    Private Sub Window_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub
    ''' <summary>
    ''' Sets the starting look with the recent list active. It then creates the data objects, ads
    ''' first, because every Fill method reads m_clsAds, and fills each list in its default order.
    ''' </summary>
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs)
        listViewFavorite.Background = Brushes.LightGray
        listViewFrequent.Background = Brushes.LightGray
        listViewRecent.Background = Brushes.White
        lblRecent.Foreground = Brushes.Red

        ' The ads data object is created only here; RefreshList and searches reuse it.
        m_clsAds = New clsAds(1)
        m_clsFavorite = New clsFavorite
        m_clsRecent = New clsRecent
        m_clsFequent = New clsFrequent
        FillListViewFavorite(SortType.SortByAddress, ComponentModel.ListSortDirection.Ascending)
        FillListViewRecent(SortType.SortByLastVisitDate, ComponentModel.ListSortDirection.Descending)
        FillListViewFrequent(SortType.SortByQty, ComponentModel.ListSortDirection.Descending)

        ' Clears any selection so the recent list gets keyboard focus without a row chosen.
        If listViewRecent.HasItems Then listViewRecent.SelectedIndex = -1
        FocusManager.SetFocusedElement(Me, listViewRecent)
    End Sub
    ''' <summary>
    ''' Opens the favorite editor for the one selected row of the list the context menu was opened
    ''' on. Selections of zero or several rows do nothing.
    ''' </summary>
    Private Sub EditFavoriteContextMenuRecent_Click(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = CType(sender, MenuItem)
        Dim ctxMenu As ContextMenu = CType(mnuItem.Parent, ContextMenu)
        ' The menu item's parent is the ContextMenu, and its PlacementTarget is the list view it
        ' was opened over.
        Dim lstView As ListView = CType(ctxMenu.PlacementTarget, ListView)
        Dim LVI As ListViewItemTemplate = Nothing

        If lstView.SelectedItems.Count <> 1 Then Exit Sub
        LVI = lstView.SelectedItems(0).Content

        Dim FavoriteEdit As New FavoriteEdit
        FavoriteEdit.SetID(LVI.ID)
        FavoriteEdit.Show(Me)
    End Sub
    ''' <summary>
    ''' Closes the context menu, leaves it visible for the next opening and gives focus back to the
    ''' shared window.
    ''' </summary>
    Private Sub CancelFavoriteContextMenuRecent_Click(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = CType(sender, MenuItem)
        Dim ctxMenu As ContextMenu = CType(mnuItem.Parent, ContextMenu)
        ctxMenu.IsOpen = False
        ctxMenu.Visibility = Visibility.Visible
        m_AddSite.Focus()
    End Sub
    ''' <summary>
    ''' Opens the selected row's address in a new tab of the owner, which must be a MainWindow. Ad
    ''' addresses arrive here without their scheme.
    ''' </summary>
    Private Sub listViewRecent_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles listViewRecent.MouseDoubleClick
        If listViewRecent.SelectedItems.Count <> 1 Then Exit Sub
        Dim LVI As ListViewItemTemplate = Nothing
        LVI = listViewRecent.SelectedItems(0).Content
        Dim URL As String = LVI.Address
        Dim mainWnd As MainWindow = TryCast(Owner, MainWindow)
        mainWnd.AddTab(URL, Nothing, True)
    End Sub
    Private Sub CancelFavoriteContextMenuFrequent_Click(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = CType(sender, MenuItem)
        Dim ctxMenu As ContextMenu = CType(mnuItem.Parent, ContextMenu)
        ctxMenu.IsOpen = False
        ctxMenu.Visibility = Visibility.Visible
        m_AddSite.Focus()
    End Sub
    ''' <summary>
    ''' Works the same way as the recent-list edit handler, acting on the list the menu was opened
    ''' on.
    ''' </summary>
    Private Sub EditFavoriteContextMenuFrequent_Click(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = CType(sender, MenuItem)
        Dim ctxMenu As ContextMenu = CType(mnuItem.Parent, ContextMenu)
        Dim lstView As ListView = CType(ctxMenu.PlacementTarget, ListView)
        Dim LVI As ListViewItemTemplate = Nothing

        If lstView.SelectedItems.Count <> 1 Then Exit Sub
        LVI = lstView.SelectedItems(0).Content

        Dim FavoriteEdit As New FavoriteEdit
        FavoriteEdit.SetID(LVI.ID)
        FavoriteEdit.Show(Me)
    End Sub
    ''' <summary>
    ''' Works the same way as the recent-list double-click, using the frequent list.
    ''' </summary>
    Private Sub listViewFrequent_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        If listViewFrequent.SelectedItems.Count <> 1 Then Exit Sub
        Dim LVI As ListViewItemTemplate = Nothing
        LVI = listViewFrequent.SelectedItems(0).Content
        Dim URL As String = LVI.Address
        Dim mainWnd As MainWindow = TryCast(Owner, MainWindow)
        mainWnd.AddTab(URL, Nothing, True)
    End Sub
    ''' <summary>
    ''' Works the same way as the recent-list double-click, using the favorites list.
    ''' </summary>
    Private Sub listViewFavorite_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        If listViewFavorite.SelectedItems.Count <> 1 Then Exit Sub
        Dim LVI As ListViewItemTemplate = Nothing
        LVI = listViewFavorite.SelectedItems(0).Content
        Dim URL As String = LVI.Address
        Dim mainWnd As MainWindow = TryCast(Owner, MainWindow)
        mainWnd.AddTab(URL, Nothing, True)
    End Sub
    Private Sub CancelFavoriteContextMenu_Click(sender As Object, e As RoutedEventArgs)
        Dim mnuItem As MenuItem = CType(sender, MenuItem)
        Dim ctxMenu As ContextMenu = CType(mnuItem.Parent, ContextMenu)
        ctxMenu.IsOpen = False
        ctxMenu.Visibility = Visibility.Visible
        m_AddSite.Focus()
    End Sub
    ''' <summary>
    ''' Runs on every key release, including keys that do not change the text. The trimmed text is
    ''' passed to the three data objects, and all lists are rebuilt by address ascending, replacing
    ''' the recent and frequent default orders.
    ''' </summary>
    Private Sub txtSearch_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtSearch.KeyUp
        Dim strSearch As String = txtSearch.Text.Trim
        m_clsFavorite.SearchTxt(strSearch)
        m_clsRecent.SearchTxt(strSearch)
        m_clsFequent.SearchTxt(strSearch)

        FillListViewFavorite(SortType.SortByAddress, ComponentModel.ListSortDirection.Ascending)
        FillListViewRecent(SortType.SortByAddress, ComponentModel.ListSortDirection.Ascending)
        FillListViewFrequent(SortType.SortByAddress, ComponentModel.ListSortDirection.Ascending)
    End Sub
    ''' <summary>
    ''' Hovering a list makes it white with a red caption and greys the other two. Unlike
    ''' HighLightControl, this leaves font weights unchanged.
    ''' </summary>
    Private Sub listViewRecent_MouseMove(sender As Object, e As MouseEventArgs) Handles listViewRecent.MouseMove
        listViewFavorite.Background = Brushes.LightGray
        listViewFrequent.Background = Brushes.LightGray
        listViewRecent.Background = Brushes.White
        lblFavorite.Foreground = Brushes.Black
        lblRecent.Foreground = Brushes.Red
        lblFrequent.Foreground = Brushes.Black
    End Sub
    Private Sub listViewFrequent_MouseMove(sender As Object, e As MouseEventArgs) Handles listViewFrequent.MouseMove
        listViewFavorite.Background = Brushes.LightGray
        listViewFrequent.Background = Brushes.White
        listViewRecent.Background = Brushes.LightGray
        lblFavorite.Foreground = Brushes.Black
        lblRecent.Foreground = Brushes.Black
        lblFrequent.Foreground = Brushes.Red
    End Sub
    Private Sub listViewFavorite_MouseMove(sender As Object, e As MouseEventArgs) Handles listViewFavorite.MouseMove
        listViewFavorite.Background = Brushes.White
        listViewFrequent.Background = Brushes.LightGray
        listViewRecent.Background = Brushes.LightGray
        lblFavorite.Foreground = Brushes.Red
        lblRecent.Foreground = Brushes.Black
        lblFrequent.Foreground = Brushes.Black
    End Sub
    ''' <summary>
    ''' Opens an empty tab in the owner, which must be a MainWindow.
    ''' </summary>
    Private Sub btnBlank_Click(sender As Object, e As RoutedEventArgs)
        Dim mainWnd As MainWindow = TryCast(Owner, MainWindow)
        mainWnd.AddTab("", Nothing, True)
    End Sub
    ''' <summary>
    ''' Highlights the panel that matches sender. It then resets the three panels to fixed z-indexes
    ''' 1 to 3 and raises sender to 4, so the active panel draws above the others. The mouse-enter
    ''' handlers call it directly with a Nothing event argument.
    ''' </summary>
    Private Sub StackPanel_GotFocus(ByVal sender As Object, ByVal e As RoutedEventArgs)

        If sender Is spRecent Then
            HighLightControl(lblRecent, listViewRecent)
        End If

        If sender Is spFrequent Then
            HighLightControl(lblFrequent, listViewFrequent)
        End If

        If sender Is spFavorite Then
            HighLightControl(lblFavorite, listViewFavorite)
        End If

        DockPanel.SetZIndex(spRecent, 1)
        DockPanel.SetZIndex(spFavorite, 2)
        DockPanel.SetZIndex(spFrequent, 3)
        DockPanel.SetZIndex(sender, 4)
    End Sub
    ''' <summary>
    ''' Resets all three lists to grey and all captions to black normal text, then marks the given
    ''' pair. Both parameters are late bound, so sender needs Foreground and FontWeight, and sender1
    ''' needs Background, at runtime.
    ''' </summary>
    Private Sub HighLightControl(ByVal sender As Object, ByVal sender1 As Object)
        listViewFavorite.Background = Brushes.LightGray
        listViewFrequent.Background = Brushes.LightGray
        listViewRecent.Background = Brushes.LightGray

        lblRecent.Foreground = Brushes.Black
        lblRecent.FontWeight = FontWeights.Normal
        lblFrequent.Foreground = Brushes.Black
        lblFrequent.FontWeight = FontWeights.Normal
        lblFavorite.Foreground = Brushes.Black
        lblFavorite.FontWeight = FontWeights.Normal

        'Color selected management elements
        sender.Foreground = Brushes.Red
        sender.FontWeight = FontWeights.Bold

        'Color selected listview
        sender1.Background = Brushes.White
    End Sub
    ''' <summary>
    ''' Hovering a caption or its panel routes through StackPanel_GotFocus, so hover and focus give
    ''' the same highlight and z-order.
    ''' </summary>
    Private Sub lblFrequent_MouseEnter(sender As Object, e As MouseEventArgs)
        StackPanel_GotFocus(spFrequent, Nothing)
    End Sub
    Private Sub lblFavorite_MouseEnter(sender As Object, e As MouseEventArgs)
        StackPanel_GotFocus(spFavorite, Nothing)
    End Sub

    Private Sub lblRecent_MouseEnter(sender As Object, e As MouseEventArgs)
        StackPanel_GotFocus(spRecent, Nothing)
    End Sub

    Private Sub spRecent_MouseEnter(sender As Object, e As MouseEventArgs)
        StackPanel_GotFocus(spRecent, Nothing)
    End Sub
    Private Sub spFavorite_MouseEnter(sender As Object, e As MouseEventArgs)
        StackPanel_GotFocus(spFavorite, Nothing)
    End Sub

    Private Sub spFrequent_MouseEnter(sender As Object, e As MouseEventArgs)
        StackPanel_GotFocus(spFrequent, Nothing)
    End Sub

    ''' <summary>
    ''' Makes the recent panel active when the window loads, matching the colors set in
    ''' Window_Loaded.
    ''' </summary>
    Private Sub AddSite_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        StackPanel_GotFocus(spRecent, Nothing)
    End Sub

    ''' <summary>
    ''' Each list is resized from the window size. For example, a 900 x 630 window with a 60-pixel
    ''' top grid gives lists of 670 x 430.
    ''' </summary>
    Private Sub AddSite_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        listViewRecent.Height = Me.Height - grdTop.ActualHeight - 140
        listViewRecent.Width = Me.Width - 230

        listViewFrequent.Height = Me.Height - grdTop.ActualHeight - 140
        listViewFrequent.Width = Me.Width - 230

        listViewFavorite.Height = Me.Height - grdTop.ActualHeight - 140
        listViewFavorite.Width = Me.Width - 230
    End Sub

    ''' <summary>
    ''' Re-syncs tooltips whenever the window is activated, but only after the first render has done
    ''' the initial sync.
    ''' </summary>
    Private Sub AddSite_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If m_ContentWasRendered Then SwitchTooltipsVisibility()
    End Sub
    Private Sub AddSite_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' Check if tooltips are enabled
        SwitchTooltipsVisibility()
        ' Set after the first sync, so later Activated events may repeat it.
        m_ContentWasRendered = True
    End Sub
    ''' <summary>
    ''' Activates the window on every mouse move over it, which raises Activated and the tooltip
    ''' check.
    ''' </summary>
    Private Sub AddSite_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        Activate()
    End Sub

    ''' <summary>
    ''' Matches the tooltips of btnBlank and txtSearch to the global
    ''' g_boDisplayTextDescriptionsUnderButtons flag. The first call always applies the flag; later
    ''' calls return early when the cached value already equals it.
    ''' </summary>
    Public Sub SwitchTooltipsVisibility()
        Static m_IsGlobalVariablesLoaded As Boolean
        If m_IsGlobalVariablesLoaded Then
            If m_TooltipsVisible = g_boDisplayTextDescriptionsUnderButtons Then Exit Sub
        Else
            m_IsGlobalVariablesLoaded = True
        End If
        ' Each tooltip is changed only when its current state differs from the flag, and any
        ' exception is ignored.
        Try
            ' Check if tooltips are enabled
            Dim pStr As String = "btnBlank"
            If ToolTipService.GetIsEnabled(btnBlank) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(btnBlank, g_boDisplayTextDescriptionsUnderButtons)
            pStr = "txtSearch"
            If ToolTipService.GetIsEnabled(txtSearch) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(txtSearch, g_boDisplayTextDescriptionsUnderButtons)
        Catch ex As Exception

        End Try
        ' The cache is updated even if setting a tooltip failed, so later calls skip the work
        ' until the global flag changes.
        m_TooltipsVisible = g_boDisplayTextDescriptionsUnderButtons
    End Sub

End Class
