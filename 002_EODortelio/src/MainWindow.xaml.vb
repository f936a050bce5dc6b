' Runs a tabbed browser window built on EO.WebBrowser. It finds named controls inside the tab
' control's template, fills the tab strip from saved tab lists, single URLs or a list fed in one
' tab at a time from a background thread, and reacts to finished page loads. The Load* entry
' points build on LoadEmptyEnvironment, ImportFromFile, LoadOnePage or LoadTabs, and each view
' item made by NewWebViewItem gets the same engine, find command, user agent and event handlers.
' Methods share m_Pages (the tab strip's items), m_CurPage, m_browserState and m_bo_InPrivate,
' which keeps private windows out of saved state and visit history. Load completion is handled in
' two steps: a worker waits on m_eventCanAutoSave, then posts the UI work to the dispatcher at
' idle priority.
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports EO.WebBrowser

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IMyWindow

    ' Used with ImportFromFile

    ' AutoSave

    ' True while LoadTabs is executing

#Region "Restore unclosed pages"

#End Region

#Region "Popup and Status window"

#End Region

#Region "Windows Shortcuts"
    ''' <summary>
    ''' The program's shortcuts while the focus is outside the page view: Ctrl+F opens the find window as
    ''' the page's find command does; Escape closes the address drop-down and the form-field list.
    ''' </summary>
    Private Sub mainTabs_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' The modifier test is an exact match, so Ctrl+Shift+F or Ctrl+Alt+F fall through. Nothing
        ' happens while no page is current.
        If e.Key = Key.F AndAlso Keyboard.Modifiers = ModifierKeys.Control AndAlso m_CurPage IsNot Nothing Then
            ' A synthetic command carrying m_nFindCommand goes through WebView_Command. This is
            ' the same command id that NewWebViewItem binds to the F key inside each page, so the
            ' find window opens the same way from either place.
            WebView_Command(m_CurPage.WebView, New EO.WebBrowser.CommandEventArgs(m_nFindCommand))
            ' Marking the key as handled keeps Ctrl+F from reaching the tab control and its
            ' children.
            e.Handled = True
        ElseIf e.Key = Key.Escape Then
            ' m_addressBox is created only during window initialisation, so Escape before then
            ' must not touch it.
            If m_addressBox IsNot Nothing Then ShowAddressList(False)
            ' Escape also closes the form-field list popup, whether or not it was open.
            PopUpInputFields.IsOpen = False
        End If
    End Sub
#End Region

#Region "Images"
#End Region

#Region "Form initialization and closing"
    Private Sub InitWindow3()
        ' ActivateProc, Window_Loaded and LoadHomeGroup each ask for it: it runs once per window.
        If Not m_firstPass Then Return
        ' The flag is cleared first, so a second call made while this one is still running also
        ' returns at once.
        m_firstPass = False
        ' Or evaluates both sides. The stored history is replaced by an empty serialized
        ' DownloadHistory when none is stored, and also whenever this window has its own engine in
        ' m_EOEngine.
        If My.Settings.DownloadHistory Is Nothing Or m_EOEngine IsNot Nothing Then
            My.Settings.DownloadHistory = DownloadHistory.Serialize(New DownloadHistory)
        End If
        ' The in-memory history is always read back from the setting, so it matches what was just
        ' stored.
        m_downloadHistory = DownloadHistory.Deserialize(My.Settings.DownloadHistory)

        ' Setting Owner to this window keeps the helper window above it, minimises it with it and
        ' closes it with it.
        m_addressBox = New AddressListBoxPopup()
        m_addressBox.Owner = Me

        m_statusWindow = New MainWindowStatusMessage()
        m_statusWindow.Owner = Me

        m_animationWindow = New MainWindowAnimationWindow
        m_animationWindow.Owner = Me

        ' The three positioning methods need the helper windows created just above.
        ' SetAnimationWindowPosition does nothing while m_needInitWindow is still True, and that
        ' flag is cleared only near the end of this method.
        SetPopupStatusPosition()
        SetStatusWindowPosition()
        SetAnimationWindowPosition()

        ' This window becomes the application's main window only when the App has no startup
        ' window and the window is not private.
        If App.Instance.m_startupWindow Is Nothing Then
            If m_bo_InPrivate = False Then
                Application.Current.MainWindow = Me
            End If
        End If

        ' GetVisualChild searches the template's visual tree by name. TryCast yields Nothing when
        ' a part is missing or has another type, so later uses depend on the template containing
        ' these parts.
        m_btnGoBack = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnGoBack"), EO.Wpf.BareButton)
        m_btnGoForward = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnGoForward"), EO.Wpf.BareButton)
        m_btnMain = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnMain"), EO.Wpf.BareButton)

        m_txtUrl = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "txtUrl"), TextBox)

        m_mainSplitView = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "mainSplitView"), EO.Wpf.SplitView)

        m_bookMarksPanel = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "BookmarksPanel"), StackPanel)
        m_internalBookmarksPanel = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "InternalBookmarksPanel"), StackPanel)
        m_bookmarksGrid = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "BookmarksGrid"), Grid)
        ' The bookmarks bar starts collapsed at zero height. ShowBookmarksPanel and
        ' UpdateBookmarkPanelSize below size it when it is meant to be visible.
        m_bookMarksPanel.Height = 0

        mainTabs.SelectedIndex = 0

        ' The comparison is case-sensitive. Any value other than "Shrink" or "Wrap" leaves the tab
        ' control's default overflow behaviour.
        If GlobalVariables.g_s_TabsOverloadStrategy = "Shrink" Then
            mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Shrink
        ElseIf GlobalVariables.g_s_TabsOverloadStrategy = "Wrap" Then
            mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Wrap
        End If

        ' The m_firstPass guard means these handlers and the window hook are attached once per
        ' window. InitWindow2 has no such guard and attaches them on each call.
        Mouse.AddPreviewMouseWheelHandler(Me, AddressOf Window_PreviewMouseWheel)
        AddHandler EO.Base.Runtime.Exception, AddressOf RuntimeExceptionEventHandler
        AddHandler EO.Base.Runtime.CrashDataAvailable, AddressOf CrashDataEventHandler

        AddWindowHook()

        GlobalVariables.g_boSuppressAds = GlobalVariables.g_bo_Enable_Ads_Suppressor_From_Beginning

        db.Fillg_sSearch()
        ' The handler is attached before GetBookmarks runs, so a BookmarksChanged raised by that
        ' load is received here.
        AddHandler App.Instance.m_bookmarksLogic.BookmarksChanged, AddressOf BookmarksChanged
        App.Instance.m_bookmarksLogic.GetBookmarks()

        If GlobalVariables.g_bo_BookmarksBarVisible Then
            ShowBookmarksPanel()
        End If

        ' Tooltip visibility is switched here only if content was already rendered before
        ' initialisation finished.
        If m_ContentWasRendered Then
            SwitchTooltipsVisibility()
        End If

        ' Clearing this flag enables SetAnimationWindowPosition from now on.
        m_needInitWindow = False

        UpdateBookmarkPanelSize()
        RaiseEvent WindowInitialised()
    End Sub
    ''' <summary>
    ''' Does the same initialisation as InitWindow3 but also binds the tab strip and loads the first
    ''' tabs. It has no first-pass guard, so each call recreates the helper windows and adds the
    ''' event handlers again.
    ''' </summary>
    Private Sub InitWindow2()
        If My.Settings.DownloadHistory Is Nothing Or m_EOEngine IsNot Nothing Then
            My.Settings.DownloadHistory = DownloadHistory.Serialize(New DownloadHistory)
        End If
        m_downloadHistory = DownloadHistory.Deserialize(My.Settings.DownloadHistory)

        m_addressBox = New AddressListBoxPopup()
        m_addressBox.Owner = Me

        m_statusWindow = New MainWindowStatusMessage()
        m_statusWindow.Owner = Me

        m_animationWindow = New MainWindowAnimationWindow
        m_animationWindow.Owner = Me

        SetPopupStatusPosition()
        SetStatusWindowPosition()
        SetAnimationWindowPosition()

        If m_bo_InPrivate = False Then
            Application.Current.MainWindow = Me
        End If

        ' The dock container is looked up before ApplyTemplate is called below. When the web view
        ' host is missing or empty, the item with the WebViewItemIdPrefix id is activated.
        m_DockContainer = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "dockContainer"), EO.Wpf.DockContainer)

        If m_WebViewsHost Is Nothing OrElse m_WebViewsHost.HasItems = False Then
            m_DockContainer.ActivateItem(WebViewItemIdPrefix)
        End If

        ' Binding ItemsSource to m_Pages makes each WebPage added to or removed from that
        ' collection show up as a tab.
        mainTabs.ItemsSource = m_Pages

        ' ApplyTemplate forces the template to be built now, so the name lookups that follow can
        ' find their parts.
        mainTabs.ApplyTemplate()

        m_btnGoBack = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnGoBack"), EO.Wpf.BareButton)
        m_btnGoForward = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnGoForward"), EO.Wpf.BareButton)
        m_btnMain = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnMain"), EO.Wpf.BareButton)

        m_txtUrl = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "txtUrl"), TextBox)

        m_mainSplitView = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "mainSplitView"), EO.Wpf.SplitView)

        m_bookMarksPanel = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "BookmarksPanel"), StackPanel)
        m_internalBookmarksPanel = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "InternalBookmarksPanel"), StackPanel)
        m_bookmarksGrid = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "BookmarksGrid"), Grid)
        m_bookMarksPanel.Height = 0

        ' A private window starts with a single empty tab and is maximised. Any other window loads
        ' its tabs through ImportFromFile.
        If m_bo_InPrivate Then
            LoadEmptyEnvironment()
            Me.WindowState = System.Windows.WindowState.Maximized
        Else
            ImportFromFile()
        End If

        mainTabs.SelectedIndex = 0

        If GlobalVariables.g_s_TabsOverloadStrategy = "Shrink" Then
            mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Shrink
        ElseIf GlobalVariables.g_s_TabsOverloadStrategy = "Wrap" Then
            mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Wrap
        End If

        ' A single tab without address shows the empty page
        If m_Pages.Count = 1 Then
            ' This step relies on the load above having set m_CurPage. A lone tab with no address
            ' is given the empty page so the window does not stay blank.
            If m_CurPage.WebView.Url = "" Then
                m_CurPage.LoadEmptyPage()
            End If
        End If


        Mouse.AddPreviewMouseWheelHandler(Me, AddressOf Window_PreviewMouseWheel)
        AddHandler EO.Base.Runtime.Exception, AddressOf RuntimeExceptionEventHandler
        AddHandler EO.Base.Runtime.CrashDataAvailable, AddressOf CrashDataEventHandler

        AddWindowHook()

        GlobalVariables.g_boSuppressAds = GlobalVariables.g_bo_Enable_Ads_Suppressor_From_Beginning

        db.Fillg_sSearch()
        AddHandler App.Instance.m_bookmarksLogic.BookmarksChanged, AddressOf BookmarksChanged
        App.Instance.m_bookmarksLogic.GetBookmarks()

        If GlobalVariables.g_bo_BookmarksBarVisible Then
            ShowBookmarksPanel()
        End If

        If m_ContentWasRendered Then
            SwitchTooltipsVisibility()
        End If

        m_needInitWindow = False

        RaiseEvent WindowInitialised()
    End Sub
#End Region

    ''' <summary>
    ''' Returns False while the magic copy timer has not been created. Otherwise it reports whether
    ''' the timer is running.
    ''' </summary>
    Public Function IsMagicCopyEnabled() As Boolean Implements IMyWindow.IsMagicCopyEnabled
        Dim boResult As Boolean = False

        If m_magicCopyTimer IsNot Nothing Then
            boResult = m_magicCopyTimer.Enabled
        End If

        Return boResult
    End Function

    Public Function IsUseImages() As Boolean Implements IMyWindow.IsUseImages
        Return m_useImages
    End Function

    Public Sub LoadAutoSavedGroup()
        ' The saved configuration is loaded before Show, and the position is restored after the
        ' window is shown.
        m_config.Load()

        Me.Show()
        m_config.RestorePosition()

        UpdateWindowParams()

        CloseAllPages()

        ' Closing all pages first means the saved group replaces the current tabs instead of being
        ' added to them.
        Dim introducerFactor As Integer = m_browserState.m_saveParams.tabs.Count
        LoadConfig(m_config.m_savedGroup, m_config.m_tabList)

        ' Setting the index to -1 and then back to 0 raises a selection change even when tab 0 was
        ' already selected.
        mainTabs.SelectedIndex = -1
        mainTabs.SelectedIndex = 0

        ' The auto-save thread is started only after the tabs exist.
        CreateAutoSaveThread()
    End Sub

    Private Sub LoadConfigurationFromDownloadedFile(filePath As String)
        ' The presets dialog is modal. Yes imports the file into this window, No opens it in a new
        ' MainWindow, and any other result does nothing. In both import cases the file is flagged
        ' for deletion after the import.
        Dim presetsWindow = New OpenPresetsWindow()
        presetsWindow.Owner = Me
        presetsWindow.ShowDialog()
        If presetsWindow.m_closeResult = MessageBoxResult.Yes Then
            m_ImportFile = filePath
            m_deleteGALNENEXFileAfterImport = True
            ImportFromFile()
        ElseIf presetsWindow.m_closeResult = MessageBoxResult.No Then
            Dim newWindow = New MainWindow(False, filePath, "")
            newWindow.m_deleteGALNENEXFileAfterImport = True
            ' The new window's LoadDefault shows it and imports the file passed to its
            ' constructor, unless that window is private.
            newWindow.LoadDefault()
        End If
    End Sub

    ''' <summary>
    ''' Runs off the UI thread. WaitOne blocks until m_eventCanAutoSave is signalled, so no
    ''' load-completion work starts before then.
    ''' </summary>
    Private Sub LoadCompletedThread(view As WebView)
        m_eventCanAutoSave.WaitOne()

        ' Empty addresses and addresses that CheckUrlIsImage accepts get no follow-up work.
        If Not String.IsNullOrEmpty(view.Url) Then
            If Not CheckUrlIsImage(view.Url) Then
                ' BeginInvoke queues LoadCompletedThread2 with the view as its argument and
                ' returns at once. SystemIdle priority runs it only when the dispatcher has
                ' nothing more urgent to do.
                Me.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New ParameterizedThreadStart(AddressOf LoadCompletedThread2), view)
            End If
        End If
    End Sub

    Private Sub LoadCompletedThread2(view As WebView)
        ' With m_displayHostDomain on, each completed load shows a message box with the page's
        ' domain. That box blocks the rest of this method until it is closed.
        If m_displayHostDomain Then
            If Not String.IsNullOrEmpty(view.Url) AndAlso GetPageByWebView(view) IsNot Nothing Then
                MessageBox.Show(String.Format("Host is {0}", GetPageByWebView(view).Domain), App.Name,
                    MessageBoxButton.OK,
                    MessageBoxImage.Information)
            End If
        End If

        ' Private windows do not record visit history.
        If Not m_bo_InPrivate Then
            SaveSomeInfo(view)
        End If

        Dim pageLoadedOnTab As WebPage = GetPageByWebView(view)

        If Not pageLoadedOnTab Is Nothing Then

            ' A new document replaces the page's elements, so the input-field events are attached
            ' again after every load.
            pageLoadedOnTab.m_inputFields.AttachEventsToControls(view)

            UpdateTextUrlBackground(view)

            ' A pending request for the shortcut page is met by loading the empty page, which
            ' starts another load and so another pass through this method.
            If pageLoadedOnTab.m_needToLoadShortcutPage Then
                pageLoadedOnTab.LoadEmptyPage()
            Else
                ' after loading new html we need to attach events again to elements
                If pageLoadedOnTab.IsShortcutsPage Then
                    ' The shortcut page's handlers, default search button and search text are set
                    ' again after each load of that page.
                    pageLoadedOnTab.AttachEvents()

                    pageLoadedOnTab.HighLightDefaultSearchButton()

                    pageLoadedOnTab.SetSearchQuery()
                End If
            End If


            ' A page that shows a quotes HTML file is scrolled down by its full height, to the
            ' bottom of the page.
            If Not pageLoadedOnTab.PageQuote Is Nothing Then
                If pageLoadedOnTab.PageQuote.HtmlFilePath <> "" Then
                    Dim sizePage As System.Drawing.Size = view.GetPageSize()
                    view.SetScrollOffset(0, sizePage.Height)
                End If
            End If

            ' Only the selected tab updates the address box. about:blank is shown as an empty box,
            ' and any other address is shown as is.
            If m_CurPage.Equals(pageLoadedOnTab) Then
                If pageLoadedOnTab.WebView.Url = "about:blank" Then
                    m_txtUrl.Text = ""
                Else
                    m_txtUrl.Text = pageLoadedOnTab.WebView.Url
                End If
            End If


        End If
    End Sub

#Region "Load Tabs from File"
    ''' <summary>
    ''' Loads nothing when pSavedGroup is Nothing. With slowly set, tabs are added one at a time
    ''' 2000 ms apart on a background thread. Otherwise they are all added at once, and either way
    ''' existing pages are closed first.
    ''' </summary>
    Public Sub LoadConfig(ByVal pSavedGroup As SavedGroup, ByRef pSavedTabList As Collection(Of SavedTab), Optional ByVal slowly As Boolean = False)
        Dim exceptionResult As Exception = Nothing

        If pSavedGroup IsNot Nothing Then
            If slowly Then
                LoadTabsSlowly(pSavedTabList, True, 2000)
            Else
                LoadTabs(pSavedTabList, True)
            End If
            mainTabs.SelectedIndex = 0
        End If

        If exceptionResult IsNot Nothing Then
            MessageBox.Show(exceptionResult.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Loads the page that advertises the business.
    ''' </summary>
    Public Sub LoadAdvertiseBusiness()
        ' LoadOnePage closes all pages again, so the window ends up holding only the advertising
        ' page.
        LoadEmptyEnvironment()

        LoadOnePage(CStr(GlobalVariables.g_advertiseBusiness))
    End Sub

    Public Sub LoadDefault()
        ' A private window never reads or restores the saved configuration. It only gets one empty
        ' tab.
        If m_bo_InPrivate Then
            LoadEmptyEnvironment()
            Return
        End If

        m_config.Load()

        Me.Show()
        m_config.RestorePosition()

        UpdateWindowParams()

        ImportFromFile()

        CreateAutoSaveThread()
    End Sub

    Public Sub LoadEmptyEnvironment()
        Me.WindowState = System.Windows.WindowState.Maximized
        Me.Show()

        UpdateWindowParams()

        CloseAllPages()

        ' The tab starts with no address. Zoom is reset to 1.0 and scrolling to the top before the
        ' empty page is loaded.
        Dim EmptyTab As WebViewItem = AddTab("", Nothing, True)
        Dim page As WebPage = EmptyTab.Page

        With page.WebView
            .ZoomFactor = 1.0
            .SetScrollOffset(0, 0)
        End With

        ''' We have to add page to the page history manually when we open empty tab
        page.AddPageHistoryIfNeed(True, "")

        page.LoadEmptyPage()

        ' Selecting -1 then 0 forces a selection change so the new tab becomes current.
        mainTabs.SelectedIndex = -1
        mainTabs.SelectedIndex = 0

        CreateAutoSaveThread()
    End Sub

    Public Sub LoadHomeGroup(obj As Object)
        ' DirectCast fails if obj is anything other than a Collection(Of SavedTab) or Nothing.
        ' With Nothing the window is only shown and initialised, and no tabs are touched.
        Dim savedTabs As Collection(Of SavedTab) = DirectCast(obj, Collection(Of SavedTab))
        Dim isSavedTabsNull As Boolean = True
        If savedTabs Is Nothing Then
            isSavedTabsNull = False
        End If

        Me.WindowState = System.Windows.WindowState.Maximized
        Me.Show()

        UpdateWindowParams()
        ' InitWindow3 runs after the window is shown and its parameters are updated. Its
        ' first-pass guard makes this call a no-op when the window was already initialised.
        InitWindow3()

        If savedTabs IsNot Nothing Then
            CloseAllPages()

            ' LoadWebpages closes existing pages by default. This placeholder tab therefore
            ' survives only when savedTabs is empty, because LoadTabs returns before closing
            ' anything in that case.
            Dim EmptyTab As WebViewItem = NewWebViewItem(Nothing)
            m_WebViewsHost.Items.Add(EmptyTab)
            m_Pages.Add(EmptyTab.Page)

            LoadWebpages(savedTabs)
        End If

    End Sub

#Region "Load some information on tabs"
    ''' <summary>
    ''' Open one page in a new tab 
    ''' </summary>
    ''' <param name="url">Page url</param>
    ''' <remarks></remarks>
    Private Sub LoadOnePage(url As String)
        ' The new tab is added directly to the host and to m_Pages rather than through AddTab.
        CloseAllPages()
        Dim EmptyTab As WebViewItem = NewWebViewItem(Nothing)
        m_WebViewsHost.Items.Add(EmptyTab)
        m_Pages.Add(EmptyTab.Page)

        ' if it is an auto saved config then it will be loaded relating to window
        ' if it is not then save changes to browserState
        If Not m_bo_InPrivate Then
            ' In a normal window the browser state records the new page so it can be saved.
            ' Private windows keep no saved state.
            m_browserState.OpenPage()
        End If

        With EmptyTab.Page.WebView
            .ZoomFactor = 1.0
            .SetScrollOffset(0, 0)
        End With

        ' The URL is loaded after zoom and scroll are reset, so the page opens at 100% and at the
        ' top.
        EmptyTab.Page.WebView.LoadUrl(url)
        mainTabs.SelectedIndex = -1
        mainTabs.SelectedIndex = 0
        CreateAutoSaveThread()
    End Sub

    Public Sub LoadOptions()
        ' The saved tabs are restored first, then the options window opens over this window.
        LoadAutoSavedGroup()
        Options.Show(Me, 1)
    End Sub

    Public Sub LoadHelpPage()
        ' Each of these entry points starts from a single empty tab in a maximised window before
        ' loading its own content.
        LoadEmptyEnvironment()
        LoadOnePage(CStr(GlobalVariables.g_helpPage))
    End Sub

    Public Sub LoadParallelSearch(str As String)
        LoadEmptyEnvironment()
        StartParallelSearch(str)
    End Sub

    Public Sub LoadPresetsPage()
        LoadEmptyEnvironment()
        LoadOnePage(CStr(GlobalVariables.g_presetsPage))
    End Sub

    Public Sub LoadVideosPage()
        LoadEmptyEnvironment()
        LoadOnePage(CStr(GlobalVariables.g_videosPage))
    End Sub

    Public Sub LoadVisualHistory()
        LoadEmptyEnvironment()
        ShowVisualHistory()
    End Sub
#End Region

    ''' <summary>
    ''' Loads web pages in the same window
    ''' </summary>
    ''' <param name="pUrl">Web page url</param>
    ''' <remarks></remarks>
    Public Sub LoadWebpage(pUrl As Collection(Of String), Optional ByVal closeExistingPages As Boolean = True)
        ' A Nothing list loads nothing and leaves the current tabs open. Each URL becomes a
        ' SavedTab with zoom 100, which LoadTabs turns into 1.0, and zero scroll offsets.
        If pUrl Is Nothing Then Return

        Dim tabs As Collection(Of SavedTab) = New Collection(Of SavedTab)
        For Each url In pUrl
            tabs.Add(New SavedTab(0, url, CDec(100), 0, 0))
        Next

        LoadTabs(tabs, closeExistingPages)
    End Sub

    ''' <summary>
    ''' Loads web page in the same window
    ''' </summary>
    ''' <param name="Url">Web page url</param>
    ''' <remarks></remarks>
    Public Sub LoadWebpage(Url As String, Optional ByVal closeExistingPages As Boolean = True)
        ' Wraps the single URL in a one-item list so it goes through the same LoadTabs path as a
        ' saved group.
        Dim Urls As Collection(Of SavedTab) = New Collection(Of SavedTab)
        Urls.Add(New SavedTab(0, Url, CDec(100), 0, 0))
        LoadTabs(Urls, closeExistingPages)
    End Sub

    Public Sub LoadWebpages(pTabs As Collection(Of SavedTab), Optional ByVal closeExistingPages As Boolean = True)
        LoadTabs(pTabs, closeExistingPages)
    End Sub

    Public Sub LoadWebSiteAtCurrentPage(address As String)
        ' Setting the view's Url starts navigation in the current tab. The address box is updated
        ' at once rather than after the load completes.
        m_txtUrl.Text = address
        m_CurPage.WebView.Url = address
        If Not m_bo_InPrivate Then
            ' The URL is stored under the current tab's position in m_Pages. If m_CurPage is not
            ' in the list, IndexOf gives -1.
            m_browserState.ChangeUrl(m_Pages.IndexOf(m_CurPage), address)
        End If
    End Sub

    ''' <summary>
    ''' Does loading of tabs from ui.tabs collection
    ''' </summary>
    ''' <param name="pTabs">Collection of tabs</param>
    ''' <param name="closeExistingPages">if true then window closes all previously opened pages</param>
    ''' <remarks></remarks>
    Public Sub LoadTabs(pTabs As Collection(Of SavedTab), Optional ByVal closeExistingPages As Boolean = True)
        ' m_LoadTab stays True for the whole load so that other code can tell tabs are being
        ' restored.
        m_LoadTab = True

        ' The list is stored in the configuration before the empty check, so a Nothing or empty
        ' request still replaces the stored list.
        m_config.m_tabList = pTabs

        ' An empty request returns without closing the existing pages.
        If pTabs Is Nothing OrElse pTabs.Count = 0 Then
            m_LoadTab = False
            Return

        End If

        If closeExistingPages Then
            CloseAllPages()
        End If

        Dim indexPage As Integer = m_Pages.Count

        For Each tab As SavedTab In pTabs
            ' Each saved tab is added with its URL, then its zoom and scroll offsets are applied
            ' to the new view.
            Dim webViewer As WebViewItem = AddTab(tab.Url, Nothing, True)

            With webViewer.Page.WebView
                ' A saved ZoomFactor is in percent: 100 gives the view 1.0 and 150 gives 1.5.
                .ZoomFactor = tab.ZoomFactor / 100
                Dim savedLoading As LastSavedLoading = New LastSavedLoading()
                ' LastSavedLoading is handed the view and the saved scroll offsets.
                savedLoading.SetScrollOffsets(webViewer.Page.WebView, tab.ScrollX, tab.ScrollY)
            End With

            indexPage += 1
        Next

        m_LoadTab = False
    End Sub

    Public Sub LoadTabsSlowly(pTabs As Collection(Of SavedTab), closeExistingPages As Boolean, delay As Integer)
        ' The tabs are copied into a new collection, so removing them as they load leaves the
        ' caller's list unchanged.
        m_slowlyLoadedTabs = New Collection(Of SavedTab)
        For Each tab As SavedTab In pTabs
            m_slowlyLoadedTabs.Add(tab)
        Next
        If closeExistingPages = True Then
            CloseAllPages()
        End If
        ' The delay is in milliseconds and is used by Thread.Sleep between tabs.
        m_slowlyLoadedTabsDelay = delay
        m_slowlyLoadedTabsThread = New Thread(AddressOf LoadTabsSlowlyTimerEvent)
        m_slowlyLoadedTabsThread.Start()
    End Sub

    ''' <summary>
    ''' Dispatcher.Invoke waits until one tab has been added on the UI thread, then the thread
    ''' sleeps. With 3 tabs and a 2000 ms delay, the tabs appear at about 0, 2 and 4 seconds and the
    ''' loop ends at about 6 seconds. Setting m_closing stops the loop before the next tab.
    ''' </summary>
    Private Sub LoadTabsSlowlyTimerEvent(state As Object)
        While m_slowlyLoadedTabs.Count > 0
            If m_closing = True Then
                Return
            End If
            Dispatcher.Invoke(DispatcherPriority.SystemIdle, New ThreadStart(AddressOf LoadTabsSlowlyTimerEvent2))
            Thread.Sleep(m_slowlyLoadedTabsDelay)
        End While
    End Sub

    Private Sub LoadTabsSlowlyTimerEvent2()
        If m_slowlyLoadedTabs.Count = 0 Then
            m_slowlyLoadedTabsTimer.Dispose()
            Return
        End If

        ' Tabs are taken in list order. AddTab gets False here, where LoadTabs passes True.
        Dim nextTab As SavedTab = m_slowlyLoadedTabs.First
        Dim webViewer As WebViewItem = AddTab(nextTab.Url, Nothing, False)
        With webViewer.Page.WebView
            Dim pageIndex As Integer = 0
            pageIndex = m_Pages.IndexOf(webViewer.Page)
            If Not m_bo_InPrivate Then
                ' Unlike LoadTabs, this path records each tab's URL in the browser state under its
                ' index in m_Pages.
                m_browserState.ChangeUrl(pageIndex, nextTab.Url)
            End If
            .ZoomFactor = nextTab.ZoomFactor / 100
            Dim savedLoading As LastSavedLoading = New LastSavedLoading()
            savedLoading.SetScrollOffsets(webViewer.Page.WebView, nextTab.ScrollX, nextTab.ScrollY)
            ' The first tab loaded into a window with no current page becomes the current page.
            If m_CurPage Is Nothing Then
                m_CurPage = webViewer.Page
            End If

        End With

        ' The tab is removed only after it has been set up, so the worker's Count check ends the
        ' loop right after the last one.
        m_slowlyLoadedTabs.Remove(nextTab)
    End Sub

    Public Sub MagicCopy(source As String) Implements IMyWindow.MagicCopy
        Dim magicSuccess As Boolean

        ' Nothing is copied unless the clipboard holds text, an image or a file list.
        If (Clipboard.ContainsText() = True _
            Or Clipboard.ContainsImage() = True _
            Or Clipboard.ContainsFileDropList() = True) Then

            magicSuccess = QuotationLogic.MagicCopy(m_CurPage.WebView, m_CurPage.m_ui.m_srcQuote, source)
            If magicSuccess = True Then
                ' IsNeedToDisplayQuotesFile decides the mode. When it is on, the quote is shown
                ' through DoQuote on the current view. Otherwise the source quote becomes the
                ' page's quote and is pasted without a quotes page, with a non-empty source
                ' overriding the quote's stored one.
                Dim displayQuoteUI As Boolean = WebPage.IsNeedToDisplayQuotesFile(True)
                m_CurPage.m_ui.m_srcQuote.m_isVisibleMode = displayQuoteUI

                If displayQuoteUI Then
                    DoQuote(m_CurPage.WebView)
                Else
                    m_CurPage.PageQuote = m_CurPage.m_ui.m_srcQuote
                    If source <> "" Then
                        m_CurPage.PageQuote.m_source = source
                    End If
                    m_CurPage.PasteQuoteWithNoPage(True)
                End If
            End If
        End If
    End Sub

    Private Sub MagicCopyTimer(sender As Object, e As EventArgs)
        Try
            ' The timer is stopped while the copy runs, so it cannot fire again during a slow copy
            ' or a message box. If an exception occurs, the timer stays off until
            ' ResumeMagicCopyTimer or PasteQuote starts it again.
            m_magicCopyTimer.Enabled = False

            MagicCopy("")

            m_magicCopyTimer.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Pass Nothing for a fresh view. A view from a new-window request keeps its own engine.
    ''' </summary>
    Private Function NewWebViewItem(view As WebView) As WebViewItem
        ' create new web view item
        Dim newEmptyTab As WebViewItem = New WebViewItem(Me, view)

        If m_EOEngine IsNot Nothing AndAlso newEmptyTab.Page.WebView.IsNewWindow = False Then
            ' WebView in a new window already have engine therefore it is not necessary
            newEmptyTab.Page.WebControl.WebView.Engine = m_EOEngine
        End If

        ' we add this for every web view item while creating it
        newEmptyTab.Page.WebView.Shortcuts = New EO.WebBrowser.Shortcut() {
                    New EO.WebBrowser.Shortcut(
                        m_nFindCommand,
                        EO.WebBrowser.KeyCode.F,
                        True, False, False)
        }

        ' Every view gets the same six handlers, so all tabs report activation, closing, favicons,
        ' launched URLs, finished loads and permission requests to this window.
        AddHandler newEmptyTab.Page.WebView.Activate, AddressOf WebView_Activate
        AddHandler newEmptyTab.Page.WebView.Closed, AddressOf WebView_Closed
        AddHandler newEmptyTab.Page.WebView.FaviconChanged, AddressOf WebView_FaviconChanged
        AddHandler newEmptyTab.Page.WebView.LaunchUrl, AddressOf WebView_LaunchUrl
        AddHandler newEmptyTab.Page.WebView.LoadCompleted, AddressOf WebView_LoadCompleted
        AddHandler newEmptyTab.Page.WebView.RequestPermissions, AddressOf WebView_RequestPermissions

        ' All views in this window send the user agent stored in GlobalVariables.g_userAgent.
        newEmptyTab.Page.WebView.CustomUserAgent = GlobalVariables.g_userAgent

        Return newEmptyTab
    End Function

    Public Sub NewWindow(s As String)
        ' Despite the name, this adds a tab with the given address to this window and creates no
        ' new window.
        AddTab(s, Nothing, True)
    End Sub

    Public Sub OpenImageInNewTab(imageURL As String) Implements IMyWindow.OpenImageInNewTab
        AddTab(imageURL, Nothing, True)
    End Sub

    ''' <summary>
    ''' Paste quotation to opened window 
    ''' </summary>
    ''' <param name="page">Page which needs to paste</param>
    ''' <remarks></remarks>
    Public Sub PasteQuote(page As WebPage)
        ' Nothing happens unless the quote is in visible mode.
        If page.PageQuote.m_isVisibleMode Then
            Try
                Dim paste As Boolean = False

                ' An empty quote HTML is never pasted, and then no page is loaded.
                If page.PageQuote.m_html <> "" Then
                    paste = page.QuotePaste(page.WebView, m_isMagicCopyMode)
                End If

                If paste Then
                    page.Title = "Quotes"

                    Dim urlString As String = "file:///" & page.PageQuote.HtmlFilePath
                    page.WebView.LoadUrl(urlString)
                End If

                ' In magic copy mode, the timer is started again after each paste attempt.
                If m_isMagicCopyMode Then m_magicCopyTimer.Start()
            Catch ex As Exception
                MessageBox.Show(ex.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If
    End Sub

#Region "MainWindowHook processing"
    Private Sub RemoveWindowHook()
        ' Removal happens only when a hook was added. Clearing the flag afterwards makes repeated
        ' calls harmless.
        If CBool(m_windowHookAdded) Then

            Dim helper As New WindowInteropHelper(Me)

            ' The handle is zero when the window has no native window, and then there is no source
            ' to unhook.
            If helper.Handle <> Nothing Then
                Dim source As HwndSource = HwndSource.FromHwnd(helper.Handle)
                source.RemoveHook(AddressOf HwndSourceHookHandler)
            End If

            m_windowHookAdded = False
        End If
    End Sub
#End Region

    Public Sub ResumeMagicCopyTimer() Implements IMyWindow.ResumeMagicCopyTimer
        ' Turns the magic copy timer back on. The timer must already have been created.
        m_magicCopyTimer.Enabled = True
    End Sub

    Private Sub SaveFavicon(pUrl As String, pFavicon As System.Drawing.Image, domain As String)
        ' Empty addresses and about:blank get no favicon record.
        If pUrl.Length = 0 Or pUrl = "about:blank" Then
            Return
        End If

        Dim db As New DBHandler
        Dim exceptionResult As Exception = Nothing

        ' limitation by db requirements ( supports only 250 length of string )
        If pUrl.Length > 250 Then pUrl = pUrl.Substring(0, 250)
        ' For example, a 300-character address is stored as its first 250 characters.
        Dim result As Boolean = db.SaveFavicon(pUrl, pFavicon, domain)

        ' A failed save is reported only when a domain is known. Failures without a domain pass
        ' silently.
        If Not result AndAlso domain <> "" Then
            MessageBox.Show("Failed to save Visited Site favorite icon", "Configuration", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    ''' <summary>
    ''' Saves setting without any delay .
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveSettingsRightNow()
        ' A private window saves nothing.
        If m_bo_InPrivate Then
            Return
        End If

        Dim i As Integer = 0

        ' Each tab's current URL is written under its position, 0 for the first tab, 1 for the
        ' second and so on, before the state is saved immediately instead of waiting for
        ' auto-save.
        For Each page As WebPage In m_Pages
            m_browserState.ChangeUrl(i, page.WebView.Url)

            i += 1
        Next

        m_browserState.SaveRightNow()
    End Sub

    Private Sub SaveSomeInfo(view As WebView)
        Try
            ' The page's document.domain is read asynchronously. The result arrives in
            ' SaveSomeInfoDomainCallback, and an exception while queueing the call is ignored.
            Dim callDomain As ScriptCall = New ScriptCall("document.domain", New ScriptCallDoneHandler(AddressOf SaveSomeInfoDomainCallback))

            view.QueueScriptCall(callDomain)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SaveSomeInfoDomainCallback(webView As Object, e As ScriptCallDoneEventArgs)
        ' A script call with no result, or an empty domain, records nothing.
        If e.Call.Result IsNot Nothing Then
            Dim domain As String = e.Call.Result.ToString

            If domain <> "" Then
                ' The visit is recorded for the view that finished loading, with the domain the
                ' script returned, and Save is given this window's dispatcher.
                Dim historySaver = New VisualHistorySaver(CType(webView, WebView), domain)

                ''' Saving data. Creating is skipped
                historySaver.Save(Dispatcher)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Callback for an asynchronous request-stream request. The HttpWebRequest comes back as the
    ''' async state.
    ''' </summary>
    Private Sub SendSearchCallback(asynchronousResult As IAsyncResult)
        ' State of request is asynchronus.
        Dim myHttpWebRequest As HttpWebRequest = DirectCast(asynchronousResult.AsyncState, HttpWebRequest)
        ' End the operation
        Dim streamResponse As Stream = myHttpWebRequest.EndGetRequestStream(asynchronousResult)
        ' The stream is closed without being written to, so the request is sent with an empty
        ' body.
        streamResponse.Close()
    End Sub

#Region "Set popups position on screen"
    Private Sub SetAnimationWindowPosition()
        ' Nothing is positioned before initialisation finishes or while the window is minimised.
        If m_needInitWindow = False And Not WindowState = System.Windows.WindowState.Minimized Then
            Dim leftMargin As Integer = mainTabs.Margin.Left
            Dim ptWindowLocation As Point
            ptWindowLocation = New Point()
            ' A maximised window is measured from the primary screen's working area. Otherwise the
            ' starting point is the window's bottom-left corner.
            If WindowState = System.Windows.WindowState.Maximized Then
                ptWindowLocation.X = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Width
                ptWindowLocation.Y = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
            Else
                ptWindowLocation.X = Left
                ptWindowLocation.Y = Top + Height
            End If


            Dim GridTop As Grid = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "GridTop"), Grid)

            ' The popup is placed at the bottom-right, 8 px in from each edge. For example, a
            ' window at Left 100, Top 50, 800 x 600 with a 200 x 100 popup gives X = 100 + 800 −
            ' 200 − 8 = 692 and Y = 650 − 100 − 8 = 542.
            ptWindowLocation.X = ptWindowLocation.X + Width - m_animationWindow.Width - 8
            ptWindowLocation.Y = ptWindowLocation.Y - m_animationWindow.Height - 8

            m_animationWindow.Left = ptWindowLocation.X
            m_animationWindow.Top = ptWindowLocation.Y
            ' Marks the animation window as having been positioned.
            m_animationWindow.m_positionInitialized = True
        End If
    End Sub

#End Region

End Class
