Imports System.ComponentModel
Imports System.Windows.Threading

''' <summary>
''' The main window's handlers that MainWindow.xaml names, and the members that the other windows
''' read from it.
''' </summary>
Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IMyWindow

    Private m_firstPass As Boolean
    Private m_tooltipsInitialized As Boolean

    Public ReadOnly Property CurrPage As WebPage
        Get
            Return m_CurPage
        End Get
    End Property

    Public ReadOnly Property IsPrivateMode As Boolean
        Get
            Return m_bo_InPrivate
        End Get
    End Property

    ''' <summary>Shows the current quote of the page in the Quotes tab.</summary>
    Private Sub DoQuote(ByVal view As EO.WebBrowser.WebView)
        CommonQuoteCopy(view)
    End Sub

    ''' <summary>Rebuilds the bookmarks bar from the bookmarks list, on this window's thread.</summary>
    Private Sub BookmarksChanged()
        If Not Dispatcher.CheckAccess() Then
            Dispatcher.BeginInvoke(New Action(AddressOf BookmarksChanged))
            Return
        End If
        If m_internalBookmarksPanel Is Nothing Then Return
        If m_panelUI Is Nothing Then m_panelUI = New BookmarkPanelUI(Me, m_internalBookmarksPanel)
        App.Instance.m_bookmarksLogic.FillPanelWithControls(Me, m_bookMarksPanel, m_internalBookmarksPanel, m_panelUI)
    End Sub

    ''' <summary>
    ''' Makes the dock items asked for by id: the web views host, a new page's tab ("WebView:" and an
    ''' address), and the console, objects and downloads panes below the pages.
    ''' </summary>
    Private Sub dockContainer_ItemNeeded(ByVal sender As Object, ByVal e As EO.Wpf.DockItemNeededEventArgs)
        Select Case e.ItemId
            Case WebViewItemIdPrefix
                m_WebViewsHost = New EO.Wpf.DockView
                e.Item = New EO.Wpf.DockItem With {.Content = m_WebViewsHost}
            Case "Console"
                m_ConsolePane = New ConsolePane
                e.Item = New EO.Wpf.DockItem With {.Title = "Console", .Content = m_ConsolePane}
                e.View = ToolViews()
            Case "Objects"
                m_ObjectsPane = New ObjectsPane
                e.Item = New EO.Wpf.DockItem With {.Title = "Objects", .Content = m_ObjectsPane}
                e.View = ToolViews()
            Case "Downloads"
                Dim pane As New DownloadsPane
                pane.m_mainWindow = Me
                pane.Bind(m_Downloads, m_downloadHistory)
                e.Item = New EO.Wpf.DockItem With {.Title = "Downloads", .Content = pane}
                e.View = ToolViews()
            Case Else
                If e.ItemId.StartsWith(WebViewItemIdPrefix) Then
                    e.Item = AddTab("", Nothing, True)
                    e.View = m_WebViewsHost
                End If
        End Select
    End Sub

    Private Function ToolViews() As EO.Wpf.DockView
        If m_ToolViews Is Nothing Then m_ToolViews = New EO.Wpf.DockView
        Return m_ToolViews
    End Function

    Private Sub btnGoBack_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If m_CurPage IsNot Nothing Then m_CurPage.GoBack()
    End Sub

    Private Sub btnGoForward_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If m_CurPage IsNot Nothing Then m_CurPage.GoForward()
    End Sub

    Private Sub btnReload_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If m_CurPage IsNot Nothing Then m_CurPage.WebView.Reload()
    End Sub

    ''' <summary>
    ''' Enter loads the typed address in the current page, or searches text that is not an address with
    ''' the address field's search engine; Down moves into the address drop-down.
    ''' </summary>
    Private Sub txtUrl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter AndAlso m_CurPage IsNot Nothing Then
            ShowAddressList(False)
            Dim typed As String = m_txtUrl.Text.Trim()
            LoadWebSiteAtCurrentPage(If(db.IsDomainCorrect(typed), typed, GlobalVariables.g_s_SearchEngineQueryString & typed))
            e.Handled = True
        ElseIf e.Key = Key.Down AndAlso m_addressBox.IsVisible Then
            m_addressBox.Activate()
            m_addressBox.AddressBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Typing in the address box lists the visited addresses that contain the text; an emptied box
    ''' lists the visits by date.
    ''' </summary>
    Private Sub txtUrl_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        If m_addressBox Is Nothing OrElse Not m_txtUrl.IsKeyboardFocused Then Return
        If m_txtUrl.Text = "" Then
            db.FillAdress(m_addressBox.AddressBox)
        Else
            db.LoadListBox(m_txtUrl.Text, m_addressBox.AddressBox, m_addressBox.IsSortByAddress, m_addressBox.IsSortByVisitsCount, m_addressBox.IsSortByDate)
        End If
        ShowAddressList(m_addressBox.AddressBox.HasItems)
    End Sub

    ''' <summary>The main menu drops down from the main button.</summary>

    Private Sub m_btnMain_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles m_btnMain.Click
        m_btnMain.ContextMenu.PlacementTarget = m_btnMain
        m_btnMain.ContextMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom
        m_btnMain.ContextMenu.IsOpen = True
    End Sub

    Private Sub btnFavorite_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        FavoriteWindow.Instance(Me, Me).Show()
    End Sub

    Private Sub Window_Initialized(ByVal sender As Object, ByVal e As EventArgs)
        ' The startup thread waits for the startup window's choice; it must not keep the program alive.
        m_startupThread = New System.Threading.Thread(AddressOf StartupThread)
        m_startupThread.IsBackground = True
        m_startupThread.Start()
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' LoadHomeGroup initialises the window itself; every other start initialises it here, once.
        If m_needInitWindow Then InitWindow()
    End Sub

    Private Sub Window_ContentRendered(ByVal sender As Object, ByVal e As EventArgs)
        If Not m_needInitWindow Then SwitchTooltipsVisibility()
        m_ContentWasRendered = True
    End Sub

    ''' <summary>
    ''' Saves the session, ends the auto-save thread and closes the pages. A window without pages (the
    ''' hidden main window when the start-up chooser closes without a choice) leaves the saved session.
    ''' </summary>
    Private Sub Window_Closing(ByVal sender As Object, ByVal e As CancelEventArgs)
        If m_Pages.Count > 0 Then SaveSettingsRightNow()
        m_closing = True
        m_eventCloseWindow.Set()
        RemoveWindowHook()
        CloseAllPages()
        If m_bo_InPrivate Then CleanCurrentCacheDirectory()
    End Sub

    Private Sub Window_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs)
        Window_LocationChanged(sender, e)
        UpdateBookmarkPanelSize()
        If m_boHyperTouchIsVisible AndAlso m_hyperTouchWindow IsNot Nothing Then UpdateSplitterPos()
    End Sub

    ''' <summary>The popups that sit on the window follow it.</summary>
    Private Sub Window_LocationChanged(ByVal sender As Object, ByVal e As EventArgs)
        m_lastTimeWindowMoved = DateTime.UtcNow
        If m_needInitWindow Then Return
        SetPopupAddressBoxPosition()
        SetStatusWindowPosition()
        SetAnimationWindowPosition()
    End Sub

    ''' <summary>Ctrl and the wheel zoom the current page in steps of 10%, from 25% to 500%.</summary>
    Private Sub Window_PreviewMouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        If m_CurPage Is Nothing OrElse (Keyboard.Modifiers And ModifierKeys.Control) = 0 Then Return
        Dim zoom As Double = m_CurPage.WebView.ZoomFactor + If(e.Delta > 0, 0.1, -0.1)
        m_CurPage.WebView.ZoomFactor = Math.Round(Math.Min(5.0, Math.Max(0.25, zoom)), 2)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The wheel over the tab strip selects the previous or the next tab, before the tab control or
    ''' the hosted view takes it.
    ''' </summary>
    Private Sub mainTabs_PreviewMouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        If mainTabs.HeaderElement Is Nothing OrElse Not mainTabs.HeaderElement.IsMouseOver OrElse m_Pages.Count = 0 Then Return
        mainTabs.SelectedIndex = (mainTabs.SelectedIndex + If(e.Delta > 0, m_Pages.Count - 1, 1)) Mod m_Pages.Count
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Ctrl and the wheel zoom (Window_PreviewMouseWheel) and the tab strip takes its own wheel
    ''' (mainTabs_PreviewMouseWheel); the rest of the window has nothing that the wheel moves.
    ''' </summary>
    Private Sub Window_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
    End Sub

    ''' <summary>
    ''' A click on the window closes the form-field list, and outside the tab control (which has its
    ''' own handler) the address drop-down.
    ''' </summary>
    Private Sub Window_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If m_addressBox IsNot Nothing AndAlso Not mainTabs.IsMouseOver Then ShowAddressList(False)
        PopUpInputFields.IsOpen = False
    End Sub

    ''' <summary>A bookmark dragged along the bookmarks bar shows the drag cursor.</summary>
    Private Sub mainTabs_GiveFeedback(ByVal sender As Object, ByVal e As GiveFeedbackEventArgs)
        e.UseDefaultCursors = False
        Mouse.SetCursor(New Cursor(New IO.MemoryStream(My.Resources.DragIcon)))
        e.Handled = True
    End Sub

    Private Sub mainTabs_LayoutUpdated(ByVal sender As Object, ByVal e As EventArgs)
        If m_bookmarksGrid IsNot Nothing AndAlso m_mainSplitView IsNot Nothing Then UpdateBookmarkPanelSize()
    End Sub

    ''' <summary>
    ''' The selected tab's page becomes the current page: its view is shown, it takes the window's
    ''' events and the address box, and the page left loses them.
    ''' </summary>
    Private Sub mainTabs_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        If e.OriginalSource IsNot mainTabs Then Return
        Dim page As WebPage = TryCast(mainTabs.SelectedItem, WebPage)
        If page Is Nothing OrElse page Is m_CurPage Then Return
        If m_CurPage IsNot Nothing Then
            ' The session keeps where the page left was scrolled to.
            If Not m_bo_InPrivate AndAlso m_Pages.Contains(m_CurPage) Then m_browserState.ChangeScrollBarsPositions(m_Pages.IndexOf(m_CurPage), m_CurPage.WebView)
            DetachPage(m_CurPage)
        End If

        m_CurPage = page
        If m_WebViewsHost IsNot Nothing Then m_WebViewsHost.SelectedItemIndex = m_Pages.IndexOf(page)
        AttachPage(page)
    End Sub

    ''' <summary>Closing a tab closes its page's view; WebView_Closed then takes the tab away.</summary>
    Private Sub mainTabs_PreviewItemClose(ByVal sender As Object, ByVal e As EO.Wpf.ItemCloseEventArgs)
        Dim page As WebPage = TryCast(e.Item, WebPage)
        e.Cancel = True
        If page IsNot Nothing Then page.WebView.Close(False)
    End Sub

    Private Sub mainTabs_NewItemRequested(ByVal sender As Object, ByVal e As EO.Wpf.NewItemRequestedEventArgs)
        AddNewTabItem(e)
    End Sub

    ''' <summary>A click anywhere outside the address box closes the address drop-down.</summary>
    Private Sub mainTabs_MouseDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        If m_addressBox IsNot Nothing AndAlso (m_txtUrl Is Nothing OrElse Not m_txtUrl.IsMouseOver) Then ShowAddressList(False)
    End Sub

    ''' <summary>A saved value clicked in the form-field list is written into the field.</summary>
    Private Sub ListInputFields_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        UseInputField()
    End Sub

    ''' <summary>Enter writes the selected saved value into the field; Escape closes the list.</summary>
    Private Sub ListInputFields_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Enter Then
            UseInputField()
            e.Handled = True
        ElseIf e.Key = Key.Escape Then
            PopUpInputFields.IsOpen = False
            e.Handled = True
        End If
    End Sub

    ''' <summary>The chosen row: a saved value, the separator or one of the fill and clean commands.</summary>
    Private Sub UseInputField()
        If m_CurPage IsNot Nothing Then m_CurPage.m_inputFields.Click(m_CurPage.WebView)
    End Sub

    Private Sub mnuBookmarks_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Call New BookmarksWindow With {.Owner = Me}.Show()
    End Sub
End Class
