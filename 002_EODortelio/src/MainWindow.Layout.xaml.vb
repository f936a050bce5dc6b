' Positions, shows and hides the browser window's satellite windows (address dropdown, status bar,
' animation, visual history, hypertouch split view, parallel search) relative to the main window
' and the primary screen's working area, and builds the window itself. The positioning routines do
' nothing while m_needInitWindow is True or the window is minimized, and the Show… methods call
' them just before showing. Each constructor resets the same field set before InitializeComponent;
' the incognito one also starts a separate web engine with its own cache folder. Activation queues
' focus for the current page through the Dispatcher, and closing tears down the startup window.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Interop
Imports EO.WebBrowser
Imports System.ComponentModel

Partial Public Class MainWindow
    Inherits Window
    Implements IMyWindow
#Region "------------------ Window initialization. GUI rearrangements -------------------"

#Region "------------------ Position calculations"

    ''' <summary>
    ''' Puts the address popup directly under m_txtUrl, at the same width. With up to five items the
    ''' height is 100; otherwise it is the smaller of 250 and the room left between the popup's top
    ''' and the bottom of the primary working area.
    ''' </summary>
    Public Sub SetPopupAddressBoxPosition()
        If m_needInitWindow = False And Me.WindowState <> System.Windows.WindowState.Minimized Then
            If m_txtUrl IsNot Nothing Then
                ' The point from UI.GetCtrlTopLeftPoint is written straight into the popup's Left
                ' and Top, so it has to be in the coordinates the popup window is placed in.
                Dim p As Point = UI.GetCtrlTopLeftPoint(Me, m_txtUrl)
                m_addressBox.Left = p.X
                m_addressBox.Top = p.Y + m_txtUrl.ActualHeight
                m_addressBox.Width = m_txtUrl.ActualWidth
                If m_addressBox.AddressBox.Items.Count <= 5 Then
                    m_addressBox.Height = 100
                Else
                    ' Example: working area height 1040 and popup top 900 leave 140, so Math.Min
                    ' gives 140 rather than 250.
                    Dim storedMaxHeight As Double = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - m_addressBox.Top
                    m_addressBox.Height = Math.Min(250, storedMaxHeight)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Anchors the status window to the main window's bottom-left corner. When maximized, that
    ''' corner is x 0 at the working-area height; otherwise it is Left and Top plus Height. The
    ''' status window is then moved 19 px right and up by its own height plus 5, and its width is
    ''' capped.
    ''' </summary>
    Private Sub SetStatusWindowPosition()
        If m_needInitWindow = False And Me.WindowState <> System.Windows.WindowState.Minimized Then
            Dim b As Integer = mainTabs.Margin.Left
            Dim p As Point

            p = New Point()
            If Me.WindowState = System.Windows.WindowState.Maximized Then
                p.X = 0.0
                p.Y = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
            Else
                p.X = Me.Left
                p.Y = Me.Top + Me.Height
            End If
            Dim GridTop As Grid = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "GridTop"), Grid)
            ' While the tab control is 50 px wide or less, the status window keeps its old place
            ' and width.
            If mainTabs.ActualWidth > 50 Then
                Dim s_width As String = CStr(mainTabs.ActualWidth - 40)
                Dim i_correctOffset As Integer = 21 - 2
                ' Example: Left 100, Top 50, Height 700 and a 30 px status window give X = 119 and
                ' Y = 750 - 30 - 5 = 715.
                p.X = p.X + i_correctOffset
                p.Y = p.Y - m_statusWindow.Height - 5
                m_statusWindow.Left = p.X
                m_statusWindow.Top = p.Y
                ' MaxWidth is the tab width minus 40, so 1000 px of tabs allow 960.
                m_statusWindow.MaxWidth = CDbl(s_width)
            End If
        End If
    End Sub

    Private Sub SetPopupStatusPosition()
    End Sub

#End Region

#Region "------------------- Startup Window -------------------"

    ''' <summary>
    ''' StartupThread waits for this value, so calling this releases its first polling loop.
    ''' </summary>
    Sub SetStartupInfo(ByVal info As StartupInfo)
        m_startupInfo = info
    End Sub

    ''' <summary>
    ''' Polls every 100 ms with Sleep, so it must run off the window's thread. It first waits for
    ''' SetStartupInfo, then for m_buttonPressed, and has no timeout. LoadEmptyEnvironment goes
    ''' through Dispatcher.BeginInvoke because it touches the window from this other thread.
    ''' </summary>
    Private Sub StartupThread()
        While m_startupInfo Is Nothing
            Threading.Thread.Sleep(100)
        End While
        While m_startupInfo.m_buttonPressed = False
            Threading.Thread.Sleep(100)
        End While
        If m_startupInfo.m_loadBlank Then
            Dispatcher.BeginInvoke(New ThreadStart(AddressOf LoadEmptyEnvironment))
        End If
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' The popup is repositioned before every Show so that it follows the current size of the URL
    ''' box. A visible visual-history window is activated again afterwards so it is not left behind
    ''' the popup.
    ''' </summary>
    Public Sub ShowAddressList(ByVal visible As Boolean)
        If visible Then
            SetPopupAddressBoxPosition()
            m_addressBox.Show()
            If m_VisualHistoryWindow IsNot Nothing Then
                If m_VisualHistoryWindow.Visibility = System.Windows.Visibility.Visible Then
                    m_VisualHistoryWindow.Activate()
                End If
            End If
        Else
            m_addressBox.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Showing requires that the window is not closing, is not minimized and is asked to show.
    ''' Nothing happens until SetAnimationWindowPosition has set m_positionInitialized.
    ''' m_displayAnimationWindow can suppress the Show itself while visual history is still
    ''' re-activated. In every other case the window is hidden, even when visible is True.
    ''' </summary>
    Public Sub ShowAnimationWindow(ByVal visible As Boolean)
        If Not m_closing And visible And Me.WindowState <> System.Windows.WindowState.Minimized Then
            SetAnimationWindowPosition()
            If m_animationWindow.m_positionInitialized Then
                If m_displayAnimationWindow Then
                    m_animationWindow.Show()
                End If
                If m_VisualHistoryWindow IsNot Nothing Then
                    If m_VisualHistoryWindow.Visibility = System.Windows.Visibility.Visible Then
                        m_VisualHistoryWindow.Activate()
                    End If
                End If
            End If
        Else
            ' Before hiding, keyboard focus goes back to the current page's web view, but only
            ' when this window is in the foreground, so focus is not taken from another
            ' application.
            If modMain.IsWindowAtForeground(Me) Then
                m_CurPage.WebView.SetFocus()
            End If
            m_animationWindow.Hide()
        End If
    End Sub

    Public Sub ShowHypertouchWindow()
        ShowHypertouchWindowNew()
    End Sub

    ''' <summary>
    ''' Stores the current zoom in m_preservedZoom and shrinks the page to 0.8. The HypertouchArea
    ''' is created and its four events are wired only on first use, so repeated calls do not add the
    ''' handlers twice. The splitter then gets a third of the space left after the 40 px margin and
    ''' the splitter itself. Example: 1240 px of tabs and a 4 px splitter give 1196 / 3 ≈ 398.7.
    ''' </summary>
    Public Sub ShowHypertouchWindowNew()
        m_CurPage.m_preservedZoom = m_CurPage.WebView.ZoomFactor
        m_CurPage.WebView.ZoomFactor = 0.8F
        If IsNothing(m_hyperTouchWindow) Then
            m_hyperTouchWindow = New HypertouchArea(Me)
            AddHandler m_hyperTouchWindow.QuoteReferencesEvent, AddressOf ExternalWindowQuoteHandler
            AddHandler m_hyperTouchWindow.NewPage, AddressOf ExternalWindowNewPageHandler
            AddHandler m_hyperTouchWindow.ShowReferences, AddressOf ExternalWindowReferenceHandler
            AddHandler m_hyperTouchWindow.ActivateChanged, AddressOf HypertouchWindowActivateChanged
        End If
        m_hyperTouchWindow.AttachView2(m_mainSplitView)
        Dim availableWidth As Double = mainTabs.ActualWidth - 40 - m_mainSplitView.SplitterWidth
        m_mainSplitView.SplitterPosition = availableWidth / 3
    End Sub

    ''' <summary>
    ''' The panel is shown by giving it a height of 25.
    ''' </summary>
    Private Sub ShowBookmarksPanel()
        m_bookMarksPanel.Height = 25
    End Sub

    ''' <summary>
    ''' Same pattern as ShowAddressList: position first, then show, then re-activate a visible
    ''' visual-history window. A minimized window or visible = False hides it.
    ''' </summary>
    Public Sub ShowStatusMessageWindow(ByVal visible As Boolean)
        If visible And Me.WindowState <> System.Windows.WindowState.Minimized Then
            SetStatusWindowPosition()
            m_statusWindow.Show()
            If m_VisualHistoryWindow IsNot Nothing Then
                If m_VisualHistoryWindow.Visibility = System.Windows.Visibility.Visible Then
                    m_VisualHistoryWindow.Activate()
                End If
            End If
        Else
            m_statusWindow.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Centres the visual-history window over the main window. When maximized, only the two sizes
    ''' are used, with no Left or Top offset. Otherwise, a window wider than the main one is set 20
    ''' px in from its left edge, and one at least as tall is set 20 px below its top. Negative
    ''' coordinates are then clamped to 0. Example: Left 100, Width 800 and a history width of 600
    ''' give Left = 100 + 100 = 200.
    ''' </summary>
    Public Sub ShowVisualHistory()
        m_VisualHistoryWindow = VisualHistoryWindow.Instance(Me)
        m_VisualHistoryWindow.ShowInTaskbar = False
        If Me.WindowState = System.Windows.WindowState.Maximized Then
            m_VisualHistoryWindow.Left = (Me.Width - m_VisualHistoryWindow.Width) / 2
            m_VisualHistoryWindow.Top = (Me.Height - m_VisualHistoryWindow.Height) / 2
        Else
            If m_VisualHistoryWindow.Width > Me.Width Then
                m_VisualHistoryWindow.Left = Me.Left + 20
            Else
                m_VisualHistoryWindow.Left = Me.Left + (Me.Width - m_VisualHistoryWindow.Width) / 2
            End If
            If m_VisualHistoryWindow.Height >= Me.Height Then
                m_VisualHistoryWindow.Top = Me.Top + 20
            Else
                m_VisualHistoryWindow.Top = Me.Top + (Me.Height - m_VisualHistoryWindow.Height) / 2
            End If
        End If
        If m_VisualHistoryWindow.Left < 0 Then
            m_VisualHistoryWindow.Left = 0
        End If
        If m_VisualHistoryWindow.Top < 0 Then
            m_VisualHistoryWindow.Top = 0
        End If
        m_VisualHistoryWindow.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Opens url in a new tab. Selecting index Count - 1 relies on the new page being both last in
    ''' m_Pages and the last tab in mainTabs. Private mode does not record the opened page in the
    ''' browser state.
    ''' </summary>
    Public Sub ShowURL(ByVal url As String)
        Dim item As WebViewItem = NewWebViewItem(Nothing)
        m_WebViewsHost.Items.Add(item)
        m_Pages.Add(item.Page)
        mainTabs.SelectedIndex = m_Pages.Count - 1
        item.Page.WebView.LoadUrl(url)
        If Not m_bo_InPrivate Then
            m_browserState.OpenPage()
        End If
    End Sub

    ''' <summary>
    ''' DOMIsReady handler that acts only on a page whose Url is empty. It detaches itself before
    ''' pasting, so the quote goes in once; loads with a non-empty Url leave the handler attached.
    ''' </summary>
    Public Sub SpecialDOMIsReadyEventForQuoting(ByVal webView As EO.WebBrowser.WebView)
        If webView.Url = "" Then
            Dim page As WebPage = GetPageByWebView(webView)
            RemoveHandler page.WebControl.DOMIsReady, AddressOf SpecialDOMIsReadyEventForQuoting
            PasteQuote(page)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the parallel-search window. When opening, both search strings must be set, so a
    ''' chooser dialog is shown if either is empty. Closing the chooser with a False or null result
    ''' aborts before the open flag is set. The new window starts 50 px right of the client origin
    ''' and takes 95% of the screen's working area or of this window's size. The event handlers are
    ''' added after Show.
    ''' </summary>
    Public Sub StartParallelSearch(ByVal phrase As String)
        Dim screenPoint As Point
        Dim placement As Win32.WINDOWPLACEMENT
        If Not m_bParallelSearchOpen Then
            ' Without its two sources the search asks for them first, in the program's chooser.
            If m_s_SearchString1 = "" OrElse m_s_SearchString2 = "" Then
                Dim chooser As New SelectSearchEngine With {.Owner = Me}
                If Not chooser.ShowDialog().GetValueOrDefault() Then Return
                m_s_SearchString1 = chooser.m_s_SearchString1
                m_s_SearchString2 = chooser.m_s_SearchString2
            End If
            m_bParallelSearchOpen = True
            m_parallelSearch = New ParallelSearchWindow()
            m_parallelSearch.m_phrase = phrase
            screenPoint = Me.PointToScreen(New Point(0, 0))
            m_parallelSearch.Left = screenPoint.X + 50
            m_parallelSearch.Top = screenPoint.Y
            m_parallelSearch.m_s_SearchString1 = m_s_SearchString1
            m_parallelSearch.m_s_SearchString2 = m_s_SearchString2
            m_parallelSearch.Owner = Me
            ' Win32 needs the structure's length field set to its size before GetWindowPlacement
            ' fills it in.
            placement.length = Len(placement)
            Win32.GetWindowPlacement(CInt(New WindowInteropHelper(Me).Handle), placement)
            ' showCmd 3 is the Win32 maximized show state; in that case the size comes from the
            ' primary working area and the window starts 10 px lower.
            If placement.showCmd = 3 Then
                m_parallelSearch.Top = screenPoint.Y + 10
                m_parallelSearch.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.95
                m_parallelSearch.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.95
            Else
                m_parallelSearch.Height = Me.Height * 0.95
                m_parallelSearch.Width = Me.Width * 0.95
            End If
            m_parallelSearch.Show()
            AddHandler m_parallelSearch.QuoteReferencesEvent, AddressOf ExternalWindowQuoteHandler
            AddHandler m_parallelSearch.Closed, AddressOf ParallelSearchWindowClosed
            AddHandler m_parallelSearch.NewPage, AddressOf ExternalWindowNewPageHandler
            AddHandler m_parallelSearch.ShowReferences, AddressOf ExternalWindowReferenceHandler
        Else
            ' Any exception from Close is swallowed, so the flag below is cleared even if closing
            ' fails.
            Try
                m_parallelSearch.Close()
            Catch ex As Exception
            End Try
            m_bParallelSearchOpen = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps the favourite button's tooltip in step with the global setting. The first call always
    ''' proceeds. Later calls return at once when the cached m_TooltipsVisible already matches,
    ''' which avoids searching the visual tree again.
    ''' </summary>
    Private Sub SwitchTooltipsVisibility()
        If m_tooltipsInitialized Then
            If m_TooltipsVisible = GlobalVariables.g_boDisplayTextDescriptionsUnderButtons Then
                Return
            End If
        Else
            m_tooltipsInitialized = True
        End If
        ' Only the element named btnFavorite inside mainTabs' visual tree is looked up and
        ' changed.
        Dim btnFavorite As EO.Wpf.BareButton = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "btnFavorite"), EO.Wpf.BareButton)
        If ToolTipService.GetIsEnabled(btnFavorite) <> GlobalVariables.g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(btnFavorite, GlobalVariables.g_boDisplayTextDescriptionsUnderButtons)
        End If
        m_TooltipsVisible = GlobalVariables.g_boDisplayTextDescriptionsUnderButtons
    End Sub

    ''' <summary>
    ''' Only sets Enabled to False on the timer; nothing in this method turns it back on.
    ''' </summary>
    Public Sub TemporarilyStopMagicCopyTimer() Implements IMyWindow.TemporarilyStopMagicCopyTimer
        m_magicCopyTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Follows the global bookmarks-bar flag. If m_panelUI has not been built yet, bookmarks are
    ''' loaded and BookmarksChanged runs before the panel is shown, so the bar has content the first
    ''' time.
    ''' </summary>
    Private Sub ToggleBookmarkBarVisibility()
        If GlobalVariables.g_bo_BookmarksBarVisible Then
            If m_panelUI Is Nothing Then
                App.Instance.m_bookmarksLogic.GetBookmarks()
                BookmarksChanged()
            End If
            ShowBookmarksPanel()
        Else
            HideBookmarksPanel()
        End If
    End Sub

    ''' <summary>
    ''' Gives the first grid column whatever split-view width the second column does not take.
    ''' Example: 1200 - 150 = 1050.
    ''' </summary>
    Private Sub UpdateBookmarkPanelSize()
        If m_bookMarksPanel IsNot Nothing And m_bookmarksGrid IsNot Nothing Then
            Dim splitViewWidth As Double = m_mainSplitView.ActualWidth
            m_bookmarksGrid.ColumnDefinitions(0).Width = New GridLength(m_mainSplitView.ActualWidth - m_bookmarksGrid.ColumnDefinitions(1).ActualWidth)
        End If
    End Sub

    ''' <summary>
    ''' Reapplies the ratio stored on the hypertouch window to the splitter and to both view widths.
    ''' It needs m_hyperTouchWindow, which ShowHypertouchWindowNew creates. Example: ratio 0.25 with
    ''' 1196 px available gives 299 and 897.
    ''' </summary>
    Private Sub UpdateSplitterPos()
        Dim availableWidth As Double = mainTabs.ActualWidth - 40 - m_mainSplitView.SplitterWidth
        m_mainSplitView.SplitterPosition = m_hyperTouchWindow.m_ratio * availableWidth
        m_mainSplitView.View1Width = New GridLength(m_hyperTouchWindow.m_ratio * availableWidth)
        m_mainSplitView.View2Width = New GridLength((1 - m_hyperTouchWindow.m_ratio) * availableWidth)
    End Sub

    ''' <summary>
    ''' Saves the window bounds and state into the browser state, except in private mode. CInt
    ''' rounds the double coordinates to the nearest whole number, with halves going to even.
    ''' </summary>
    Private Sub UpdateWindowParams()
        If Not m_bo_InPrivate Then
            Dim wp As New WindowParams()
            wp.left = CInt(Me.Left)
            wp.top = CInt(Me.Top)
            wp.width = CInt(Me.Width)
            wp.height = CInt(Me.Height)
            wp.windowState = Me.WindowState
            ' A maximized window is stored at 0,0 with the primary working-area size instead of
            ' its own Left, Top, Width and Height.
            If Me.WindowState = System.Windows.WindowState.Maximized Then
                wp.left = 0
                wp.top = 0
                wp.width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                wp.height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
            End If
            m_browserState.UpdateWindowParams(wp)
        End If
    End Sub

    ''' <summary>
    ''' Colours the URL box for the current page only. A page whose recorded bad-certificate URL is
    ''' non-empty and equals the loaded URL is marked Bad. Bad gives a light red background and
    ''' NoneOrValid gives white. Any other certificate type leaves the colour unchanged, and nothing
    ''' here sets a page back to NoneOrValid.
    ''' </summary>
    Public Sub UpdateTextUrlBackground(ByVal webView As EO.WebBrowser.WebView)
        Dim page As WebPage = GetPageByWebView(webView)
        If page IsNot Nothing Then
            If page.Equals(m_CurPage) Then
                If page.m_badSSLCertificatePageURL = webView.Url And page.m_badSSLCertificatePageURL <> "" Then
                    page.m_certificateType = CertificateType.Bad
                End If
                Select Case page.m_certificateType
                    Case CertificateType.NoneOrValid
                        m_txtUrl.Background = System.Windows.Media.Brushes.White
                    Case CertificateType.Bad
                        m_txtUrl.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 136, 136))
                End Select
            End If
        End If
    End Sub

    Public Sub UpdateBookmarkAfterPageIsLoaded()
    End Sub

    Private WithEvents StackPanel1 As System.Windows.Controls.StackPanel

    ''' <summary>
    ''' Default constructor. After the shared field reset and InitializeComponent, the download
    ''' history setting is replaced with an empty serialized history when none is stored or when
    ''' m_EOEngine already exists. Glass is then enabled and old engine cache folders are cleaned
    ''' up.
    ''' </summary>
    Public Sub New()
        m_canAutoSave = True
        m_canAutoSavePrev = False
        m_deleteGALNENEXFileAfterImport = False
        ' Manual-reset handles stay in the state they are given until explicitly reset. Auto-save
        ' and new-tab starts are therefore open from the start, while the close event starts
        ' unsignaled.
        m_eventCanAutoSave = New EventWaitHandle(True, EventResetMode.ManualReset)
        m_browserState = New BrowserState()
        m_closing = False
        m_currentPrivateModeCacheDirectory = ""
        m_isConfigLoading = False
        m_bo_InPrivate = False
        m_panelUI = Nothing
        m_externalMoveResize = False
        m_Downloads = New DownloadList()
        m_FileName = ""
        m_ImportFile = ""
        m_LastVisited = False
        m_LoadHomeGroup = False
        m_LoadLastSavedGroup = False
        m_LoadTab = False
        db = New Database()
        m_Pages = New System.Collections.ObjectModel.ObservableCollection(Of WebPage)()
        m_useAutoSaveThread = True
        m_eventCloseWindow = New EventWaitHandle(False, EventResetMode.ManualReset)
        m_boHyperTouchIsVisible = False
        m_VisualHistoryWindow = Nothing
        m_isMagicCopyMode = False
        mLastUrl = String.Empty
        m_prevURL = ""
        m_bParallelSearchOpen = False
        m_displayComputerInfo = False
        m_displayHostDomain = False
        m_magicCopyTimer = Nothing
        m_quotePage = Nothing
        m_hyperTouchWindow = Nothing
        m_referencesWindow = Nothing
        m_popupLoadingStatusShouldBeVisible = False
        m_lastTimeWindowMoved = DateTime.UtcNow
        m_freeze = True
        m_mousePoint = New System.Drawing.Point(0, 0)
        m_eventCanAddNewTab = New EventWaitHandle(True, EventResetMode.ManualReset)
        m_windowHookAdded = False
        m_privateModeMessageDisplayed = False
        m_displayAnimationWindow = True
        ' SetPopupAddressBoxPosition and SetStatusWindowPosition do nothing while this stays True.
        m_needInitWindow = True
        m_firstActivate = True
        m_config = New MainWindowConfig(Me)
        m_savedFocus = New SavedFocus()
        m_closeStartupWindow = True
        m_firstPass = True
        m_s_SearchString1 = ""
        m_s_SearchString2 = ""
        InitializeComponent()
        modMain.ChangeTooltipsSettings()
        If My.Settings.DownloadHistory Is Nothing Or m_EOEngine IsNot Nothing Then
            My.Settings.DownloadHistory = DownloadHistory.Serialize(New DownloadHistory())
        End If
        mainWinChrome.EnableGlass = True
        EO.WebEngine.Engine.CleanUpCacheFolders(EO.WebEngine.CacheFolderCleanUpPolicy.AllOldVersions)
        If m_displayComputerInfo Then
            Dim motherboardSerial As String = GetMotherboardSerial()
            Dim cpuSerial As String = GetCPUSerial()
            MessageBox.Show(String.Format("System serial number is {0}, CPU ID is {1}", motherboardSerial, cpuSerial), App.Name, MessageBoxButton.OK, MessageBoxImage.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' Sets the same defaults, then applies the three load flags only after InitializeComponent has
    ''' run. Unlike the other two constructors, it neither calls modMain.ChangeTooltipsSettings nor
    ''' cleans engine cache folders.
    ''' </summary>
    Public Sub New(ByVal pLoadLastSavedGroup As Boolean, ByVal pLoadHomeGroup As Boolean, ByVal pLastVisited As Boolean)
        m_canAutoSave = True
        m_canAutoSavePrev = False
        m_deleteGALNENEXFileAfterImport = False
        m_eventCanAutoSave = New EventWaitHandle(True, EventResetMode.ManualReset)
        m_browserState = New BrowserState()
        m_closing = False
        m_currentPrivateModeCacheDirectory = ""
        m_isConfigLoading = False
        m_bo_InPrivate = False
        m_panelUI = Nothing
        m_externalMoveResize = False
        m_Downloads = New DownloadList()
        m_FileName = ""
        m_ImportFile = ""
        m_LastVisited = False
        m_LoadHomeGroup = False
        m_LoadLastSavedGroup = False
        m_LoadTab = False
        db = New Database()
        m_Pages = New System.Collections.ObjectModel.ObservableCollection(Of WebPage)()
        m_useAutoSaveThread = True
        m_eventCloseWindow = New EventWaitHandle(False, EventResetMode.ManualReset)
        m_boHyperTouchIsVisible = False
        m_VisualHistoryWindow = Nothing
        m_isMagicCopyMode = False
        mLastUrl = String.Empty
        m_prevURL = ""
        m_bParallelSearchOpen = False
        m_displayComputerInfo = False
        m_displayHostDomain = False
        m_magicCopyTimer = Nothing
        m_quotePage = Nothing
        m_hyperTouchWindow = Nothing
        m_referencesWindow = Nothing
        m_popupLoadingStatusShouldBeVisible = False
        m_lastTimeWindowMoved = DateTime.UtcNow
        m_freeze = True
        m_mousePoint = New System.Drawing.Point(0, 0)
        m_eventCanAddNewTab = New EventWaitHandle(True, EventResetMode.ManualReset)
        m_windowHookAdded = False
        m_privateModeMessageDisplayed = False
        m_displayAnimationWindow = True
        m_needInitWindow = True
        m_firstActivate = True
        m_config = New MainWindowConfig(Me)
        m_savedFocus = New SavedFocus()
        m_closeStartupWindow = True
        m_firstPass = True
        m_s_SearchString1 = ""
        m_s_SearchString2 = ""
        InitializeComponent()
        m_LoadLastSavedGroup = pLoadLastSavedGroup
        m_LoadHomeGroup = pLoadHomeGroup
        m_LastVisited = pLastVisited
        mainWinChrome.EnableGlass = True
    End Sub

    ''' <summary>
    ''' In incognito mode the chrome is gray and without glass, and the window gets its own web
    ''' engine. That engine uses a new cache folder under the global cache path, which is created
    ''' before the engine starts. The import file and file name are stored last, in both modes.
    ''' </summary>
    Public Sub New(ByVal incognito As Boolean, Optional ByVal pImportFile As String = "", Optional ByVal pFileName As String = "")
        m_canAutoSave = True
        m_canAutoSavePrev = False
        m_deleteGALNENEXFileAfterImport = False
        m_eventCanAutoSave = New EventWaitHandle(True, EventResetMode.ManualReset)
        m_browserState = New BrowserState()
        m_closing = False
        m_currentPrivateModeCacheDirectory = ""
        m_isConfigLoading = False
        m_bo_InPrivate = False
        m_panelUI = Nothing
        m_externalMoveResize = False
        m_Downloads = New DownloadList()
        m_FileName = ""
        m_ImportFile = ""
        m_LastVisited = False
        m_LoadHomeGroup = False
        m_LoadLastSavedGroup = False
        m_LoadTab = False
        db = New Database()
        m_Pages = New System.Collections.ObjectModel.ObservableCollection(Of WebPage)()
        m_useAutoSaveThread = True
        m_eventCloseWindow = New EventWaitHandle(False, EventResetMode.ManualReset)
        m_boHyperTouchIsVisible = False
        m_VisualHistoryWindow = Nothing
        m_isMagicCopyMode = False
        mLastUrl = String.Empty
        m_prevURL = ""
        m_bParallelSearchOpen = False
        m_displayComputerInfo = False
        m_displayHostDomain = False
        m_magicCopyTimer = Nothing
        m_quotePage = Nothing
        m_hyperTouchWindow = Nothing
        m_referencesWindow = Nothing
        m_popupLoadingStatusShouldBeVisible = False
        m_lastTimeWindowMoved = DateTime.UtcNow
        m_freeze = True
        m_mousePoint = New System.Drawing.Point(0, 0)
        m_eventCanAddNewTab = New EventWaitHandle(True, EventResetMode.ManualReset)
        m_windowHookAdded = False
        m_privateModeMessageDisplayed = False
        m_displayAnimationWindow = True
        m_needInitWindow = True
        m_firstActivate = True
        m_config = New MainWindowConfig(Me)
        m_savedFocus = New SavedFocus()
        m_closeStartupWindow = True
        m_firstPass = True
        m_s_SearchString1 = ""
        m_s_SearchString2 = ""
        InitializeComponent()
        modMain.ChangeTooltipsSettings()
        If incognito Then
            mainWinChrome.EnableGlass = False
            mainWinChrome.Background = System.Windows.Media.Brushes.LightSlateGray
            m_bo_InPrivate = True
            Dim rnd As New Random()
            ' Random.Next(99999) yields 0 to 99998, so the engine is named, for example, PR_4821.
            Dim number As Integer = rnd.Next(99999)
            Dim engineName As String = "PR_" & number.ToString()
            m_currentPrivateModeCacheDirectory = GlobalVariables.g_s_Folder_CachePath & "\" & engineName
            IO.Directory.CreateDirectory(m_currentPrivateModeCacheDirectory)
            m_EOEngine = EO.WebEngine.Engine.Create(engineName)
            ' The engine is stopped, allowed to restart and given the new cache path, then started
            ' again so that it runs with that folder.
            m_EOEngine.Stop(True)
            m_EOEngine.AllowRestart = True
            m_EOEngine.Options.CachePath = m_currentPrivateModeCacheDirectory
            m_EOEngine.Start()
        Else
            mainWinChrome.EnableGlass = True
            EO.WebEngine.Engine.CleanUpCacheFolders(EO.WebEngine.CacheFolderCleanUpPolicy.AllOldVersions)
        End If
        m_ImportFile = pImportFile
        m_FileName = pFileName
    End Sub

    ''' <summary>
    ''' Runs ActivateProc, then hands focusing to a thread whose only job is to queue Activate2 on
    ''' the Dispatcher, so focus is set after this handler returns. The startup window is hidden
    ''' through its own Dispatcher, and m_hideCommandIsSent makes sure that request is sent once.
    ''' </summary>
    Private Sub Window_Activated(ByVal sender As Object, ByVal e As EventArgs)
        ActivateProc()
        ' if m_CurPage is not initialized, calling Activate1 can cause error thrown by breakpoint when Shopper is first opened
        If m_CurPage IsNot Nothing Then
            Dim thread As New Threading.Thread(AddressOf Activate1)
            thread.Start()
        End If
        If m_startupInfo IsNot Nothing Then
            If m_startupInfo.m_hideCommandIsSent = False Then
                m_startupInfo.m_hideCommandIsSent = True
                If m_startupInfo.startupWnd.Visibility = System.Windows.Visibility.Visible Then
                    m_startupInfo.startupWnd.Dispatcher.BeginInvoke(New System.Action(AddressOf m_startupInfo.startupWnd.Hide))
                End If
            End If
        End If
    End Sub

    Private Sub Activate1()
        Me.Dispatcher.BeginInvoke(New ThreadStart(AddressOf Activate2))
    End Sub

    ''' <summary>
    ''' m_CurPage is checked again because it can change between queueing and running. Both the WPF
    ''' control and the web view get focus.
    ''' </summary>
    Private Sub Activate2()
        If m_CurPage IsNot Nothing Then
            m_CurPage.WebControl.Focus()
            m_CurPage.WebControl.WebView.SetFocus()
        End If
    End Sub

    ''' <summary>
    ''' When either cleanup-at-exit setting is on, the default engine is stopped. When
    ''' m_closeStartupWindow is set, the startup window is closed on its own Dispatcher.
    ''' </summary>
    Private Sub Window_Closed(ByVal sender As Object, ByVal e As EventArgs)
        If GlobalVariables.g_bo_DeleteCookies_At_The_End Or GlobalVariables.g_bo_DeleteTempFiles_At_The_End Then
            EO.WebEngine.Engine.Default.Stop(True)
        End If
        If m_closeStartupWindow = True Then
            If m_startupInfo IsNot Nothing Then
                If m_startupInfo.startupWnd IsNot Nothing Then
                    m_startupInfo.startupWnd.Dispatcher.BeginInvoke(New System.Threading.ThreadStart(AddressOf m_startupInfo.startupWnd.Close))
                End If
            End If
        End If
    End Sub

End Class
