' Implements the main window's menu commands and its per-page web view event handling. Menu
' handlers look up menu items by name under mainTabs, copy their checked state into globals or
' fields, and then reload pages or toggle UI. The references, hypertouch and parallel-search
' windows are wired with AddHandler, and their Closed handlers unwire them and clear the field, so
' the next request builds a fresh window. AttachPage and DetachPage subscribe and unsubscribe the
' same set of WebView events, guarded by the page's m_attached flag. The web view handlers keep
' the address bar, navigation buttons, panes and, outside private mode, m_browserState in step
' with the pages.
Imports System
Imports System.Diagnostics
Imports System.Threading
Imports System.Timers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Microsoft.Win32
Imports System.Windows.Input

Imports EO.Pdf
Imports EO.Pdf.Wpf

Imports EO.Base
Imports EO.WebBrowser
Imports EO.WebBrowser.Wpf

Imports System.Windows.Media

Imports System.Windows.Forms
Imports System.IO
Imports System.Windows.Threading
Imports System.Windows.Interop
Imports WpfAnimatedGif

Partial Public Class MainWindow : Inherits Window : Implements IMyWindow

#Region ":: Fields"
#End Region ':: Fields

#Region ":: Main Menu Items"
    ' :: Main Menu Items -----------------------------------------------

    Private Sub Menu1Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Syncs each top-level item's check mark with stored state when the menu loads. Only items
        ' whose Name matches one of the four names are touched. The Downloads item is updated only
        ' when the dock container exists, and it is checked exactly when a dock item with id
        ' "Downloads" is present.
        Menu1 = TryCast(sender, EO.Wpf.Menu)
        For Each itm As EO.Wpf.MenuItem In Menu1.Items
            If itm.Name = "eomnuSuppressAds" Then
                itm.IsChecked = GlobalVariables.g_boSuppressAds

            ElseIf itm.Name = "eomnuDownloads" Then
                If Not IsNothing(m_DockContainer) Then
                    Dim item As EO.Wpf.DockItem = m_DockContainer.GetItemById("Downloads")
                    itm.IsChecked = Not item Is Nothing
                End If

            ElseIf itm.Name = "eomnuHyperMode" Then
                itm.IsChecked = Me.m_boHyperTouchIsVisible

            ElseIf itm.Name = "eomnuShowBookmarksBar" Then
                itm.IsChecked = GlobalVariables.g_bo_BookmarksBarVisible

            End If
        Next
    End Sub
    Private Sub mnuShowBookmarksBar_Click(sender As Object, e As RoutedEventArgs)
        Dim eomnuShowBookmarksBar As EO.Wpf.MenuItem
        ' The menu item is found by name in mainTabs' visual tree rather than through sender, and
        ' its current IsChecked value becomes the stored setting.
        eomnuShowBookmarksBar = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(Me.mainTabs, "eomnuShowBookmarksBar"), EO.Wpf.MenuItem)

        GlobalVariables.g_bo_BookmarksBarVisible = eomnuShowBookmarksBar.IsChecked

        ' The global is written first, so it already holds the new state when
        ' ToggleBookmarkBarVisibility runs.
        ToggleBookmarkBarVisibility()
    End Sub
    Private Sub mnuSuppresAds_Click(sender As Object, e As RoutedEventArgs)
        Dim eomnuSuppressAds As EO.Wpf.MenuItem
        eomnuSuppressAds = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(Me.mainTabs, "eomnuSuppressAds"), EO.Wpf.MenuItem)

        ' Only the global flag changes here; pages are not reloaded, so already loaded content is
        ' unaffected.
        GlobalVariables.g_boSuppressAds = eomnuSuppressAds.IsChecked

    End Sub
    Private Sub mnuRestoreImages_Click(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub mnuPDFViewer_Click(sender As Object, e As RoutedEventArgs)
        Dim f As New PdfViewer
        f.Show()
    End Sub
    Private Sub mnuLoadImages_Click(sender As Object, e As RoutedEventArgs)
        Dim eomnuSupressImages As EO.Wpf.MenuItem
        eomnuSupressImages = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(mainTabs, "mnuLoadImages"), EO.Wpf.MenuItem)

        ' Only the current page is reloaded after the field changes; other tabs keep their loaded
        ' content.
        m_useImages = eomnuSupressImages.IsChecked

        Me.m_CurPage.WebView.Reload()
    End Sub
    Public Sub mnuParallelSearch_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' An empty string starts the parallel search with no initial query text.
        Me.StartParallelSearch("")
    End Sub
    Public Sub mnuWrap_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Each of the four overflow handlers sets one TabItemOverflowStrategy on mainTabs, and the
        ' last one clicked wins.
        mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Wrap
    End Sub
    Public Sub mnuClip_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Clip
    End Sub
    Public Sub mnuScroll_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Scroll
    End Sub
    Public Sub mnuSchrink_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Shrink
    End Sub
    Private Sub ReferencedWindowClosed(ByVal sender As Object, ByVal e As EventArgs)
        ' Unsubscribes all three handlers before closing, so no handler on this window runs for
        ' the closing window, and then nulls the field so ShowReferencesWindow creates a new
        ' window next time.
        If IsNothing(m_referencesWindow) = False Then
            RemoveHandler m_referencesWindow.QuoteReferencesEvent, AddressOf ExternalWindowQuoteHandler
            RemoveHandler m_referencesWindow.Closed, AddressOf ReferencedWindowClosed
            RemoveHandler m_referencesWindow.NewPage, AddressOf ExternalWindowNewPageHandler
            m_referencesWindow.Close()
            m_referencesWindow = Nothing
        End If
    End Sub
    Private Sub HypertouchWindowClosed(ByVal sender As Object, ByVal e As EventArgs)
        m_boHyperTouchIsVisible = False

        ' Resets MaxWidth to the primary screen's working-area width when the hypertouch window
        ' goes away.
        Me.MaxWidth = Screen.PrimaryScreen.WorkingArea.Width
        ' The field is cleared after its handlers are removed, so a later hypertouch window starts
        ' unwired.
        RemoveHandler Me.m_hyperTouchWindow.QuoteReferencesEvent, AddressOf ExternalWindowQuoteHandler
        RemoveHandler Me.m_hyperTouchWindow.NewPage, AddressOf ExternalWindowNewPageHandler
        RemoveHandler Me.m_hyperTouchWindow.ShowReferences, AddressOf ExternalWindowReferenceHandler
        Me.m_hyperTouchWindow = Nothing
        For Each p As WebPage In m_Pages
            ' Zoom is restored only for pages whose factor is exactly this constant and whose
            ' preserved zoom is nonzero. For example, a page at that factor with m_preservedZoom
            ' 1.25 returns to 1.25, while a page at 1.0 stays at 1.0. Either way, every page's
            ' m_preservedZoom is reset to 0.
            If p.WebView.ZoomFactor = 0.800000011920929 Then
                If Not (p.m_preservedZoom = 0) Then
                    p.WebView.ZoomFactor = p.m_preservedZoom
                End If
            End If
            p.m_preservedZoom = 0
        Next
    End Sub
    Private Sub HypertouchWindowActivateChanged(ByVal activated As Boolean)
        ' Mirrors the hypertouch window's activation, so Menu1Loaded checks the hyper mode item
        ' only while that window reports itself active.
        m_boHyperTouchIsVisible = activated
    End Sub
    Private Sub ParallelSearchWindowClosed(ByVal sender As Object, ByVal e As EventArgs)
        If IsNothing(m_parallelSearch) = False Then
            ' The two search strings are copied back before the window is dropped, so the main
            ' window keeps the last queries after it closes.
            m_s_SearchString1 = m_parallelSearch.m_s_SearchString1
            m_s_SearchString2 = m_parallelSearch.m_s_SearchString2
            RemoveHandler m_parallelSearch.QuoteReferencesEvent, AddressOf ExternalWindowQuoteHandler
            RemoveHandler m_parallelSearch.Closed, AddressOf ParallelSearchWindowClosed
            RemoveHandler m_parallelSearch.NewPage, AddressOf ExternalWindowNewPageHandler
            RemoveHandler m_parallelSearch.ShowReferences, AddressOf ExternalWindowReferenceHandler
            m_parallelSearch.Close()
            m_parallelSearch = Nothing
        End If
        ' Cleared even when m_parallelSearch was already Nothing, so the flag never stays set
        ' after a close notification.
        m_bParallelSearchOpen = False
    End Sub
    Private Sub mnuMagicCopy_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
    End Sub
    Public Sub mnuReferencesClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The script evaluates to the page's selected text. The call is queued, and
        ' ReferencesClickCallback runs later and reads the result from the stored ScriptCall.
        Dim js As String = "window.getSelection().toString();"
        Dim scriptcall As New ScriptCall(js, New EO.Base.Action(AddressOf ReferencesClickCallback))
        ' The queued call is kept in a field because the callback takes no arguments and must read
        ' Result from it. A second click before the first completes overwrites this field.
        m_ReferencesScriptCall = m_CurPage.WebView.QueueScriptCall(scriptcall)
    End Sub
    Sub ReferencesClickCallback()
        ' Result.ToString turns the script's return value into the string passed as the selection.
        ShowReferencesWindow(m_ReferencesScriptCall.Result.ToString)
    End Sub
    Sub ShowReferencesWindow(SelectedString As String)
        ' Only one references window exists at a time. The first request creates and positions it,
        ' and later requests reuse it and only navigate it.
        If IsNothing(m_referencesWindow) Then
            m_referencesWindow = New ReferencesWindow
            m_referencesWindow.SearchSting = GlobalVariables.g_s_ReferencesQueryString
            m_referencesWindow.SelectedSting = SelectedString
            ' Any exception while showing, placing or wiring the new window is caught and ignored,
            ' so it does not reach the menu click. The field keeps the new window in that case.
            Try
                ' The owner is assigned before Show, so the window opens already tied to this main
                ' window.
                m_referencesWindow.AssignOwner(Me)
                m_referencesWindow.Show()

                Dim placement As New Win32.WINDOWPLACEMENT
                ' GetWindowPlacement requires the structure's length field to hold its size before
                ' the call.
                placement.length = Len(placement)

                Win32.GetWindowPlacement(New WindowInteropHelper(Me).Handle, placement)

                ' When maximized, the window takes the right half of the primary working area:
                ' with a 1920 x 1040 area, Left = 960, Top = 0, Width = 960, Height = 1040.
                ' Otherwise it covers the right half of this window: Left 100 and Width 1200 give
                ' Left 700 and Width 600, with the same Top and Height.
                If placement.showCmd = 3 Then ' maximized
                    placement.showCmd = 1 ' non-maximized
                    m_referencesWindow.Left = Screen.PrimaryScreen.WorkingArea.Width / 2
                    m_referencesWindow.Top = 0
                    m_referencesWindow.Width = Screen.PrimaryScreen.WorkingArea.Width / 2
                    m_referencesWindow.Height = Screen.PrimaryScreen.WorkingArea.Height
                Else
                    m_referencesWindow.Left = Me.Left + Me.Width / 2
                    m_referencesWindow.Top = Me.Top
                    m_referencesWindow.Width = Me.Width / 2
                    m_referencesWindow.Height = Me.Height
                End If
                m_referencesWindow.Focus()

                ' Handlers are attached only after the window is shown and placed. An exception
                ' before this point leaves them unattached.
                AddHandler m_referencesWindow.QuoteReferencesEvent, AddressOf ExternalWindowQuoteHandler
                AddHandler m_referencesWindow.Closed, AddressOf ReferencedWindowClosed
                AddHandler m_referencesWindow.NewPage, AddressOf ExternalWindowNewPageHandler

            Catch ex As Exception
            End Try
        Else

            Try

                ' When the window exists, it is restored from minimized and sent to the search
                ' string followed directly by the URL-encoded selection.
                m_referencesWindow.WindowState = WindowState.Normal
                ' The stored query and selection are refreshed first, so the URL built below uses
                ' the current values. For example, a selection "a b" is appended as "a%20b".
                m_referencesWindow.SearchSting = GlobalVariables.g_s_ReferencesQueryString
                m_referencesWindow.SelectedSting = SelectedString
                m_referencesWindow.m_WebView.Url = m_referencesWindow.SearchSting & Uri.EscapeDataString(SelectedString)
            Catch ex As Exception
            End Try

        End If
    End Sub
    Private Sub mnuVisualHistory_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ShowVisualHistory()
    End Sub
    Private Sub eomnuVisualHistory_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' A right-click on this item opens Explorer rooted at the visual history folder. Setting
        ' Handled stops the routed event from reaching the menu's other right-button handling.
        System.Diagnostics.Process.Start("explorer.exe", "/root," & GlobalVariables.g_s_Folder_Visual_History)
        e.Handled = True
    End Sub
    Private Sub eomnuMagicCopyMode_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' Same pattern as the visual history item, but for the quotes folder.
        System.Diagnostics.Process.Start("explorer.exe", "/root," & GlobalVariables.g_s_Folder_Quotes)
        e.Handled = True
    End Sub
    Private Sub eomnuSaveExportConfig_MouseRightButtonUp(sender As Object, e As Input.MouseButtonEventArgs)
        ' Opens Explorer rooted at the export and import folder.
        System.Diagnostics.Process.Start("explorer.exe", "/root," & GlobalVariables.g_s_Folder_ExportAndImport)
        e.Handled = True
    End Sub
    Private Sub eomnuAddNewFrom_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' This and the following right-button handlers only mark the event handled, which keeps
        ' the right-click from bubbling further for these items.
        e.Handled = True
    End Sub
    Private Sub eomnuHyperMode_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuVisualHistory_MouseRightButtonUp_1(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuFavorites_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuLoadImportConfig_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuHomePageScheduler_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuLSuppresAds_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuSupressImages_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuScreenshotBrowser_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' A right-click opens the current page's images folder through its UI object instead of
        ' taking a screenshot.
        m_CurPage.m_ui.OpenImagesFolder()
        e.Handled = True
    End Sub
    Private Sub eomnuPrivateMode_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuDownloads_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuParallelSearch_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuSelectSearchEngines_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuOptions_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuAdvertiseYOURWebsite_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuDeveloper_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuConsole_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuObjects_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuDebugUI_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuAbout_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub eomnuClose_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs)
        e.Handled = True
    End Sub
    Private Sub mnuPrivateMode_Click(sender As Object, e As RoutedEventArgs)
        ' Creates another MainWindow with True and two empty strings and calls LoadDefault on it.
        ' This window keeps no reference to it.
        Dim window As New MainWindow(True, "", "")
        window.LoadDefault()
    End Sub

    Private Sub mnuScreenshotBrowser_Click(sender As Object, e As RoutedEventArgs)
        ' Forwards the click to the current page's UI object, so the screenshot always targets the
        ' selected tab.
        m_CurPage.m_ui.MenuScreenshotPageClick(sender, e)
    End Sub
    Private Sub mnuSelectSearchEngines_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The search engine selection is delegated to SearchEngine.Instance, with this window
        ' passed in.
        SearchEngine.Instance(Me)
    End Sub
    Private Sub mnuNoImages_Click(sender As Object, e As RoutedEventArgs)
        Dim eomnuSupressImages As EO.Wpf.MenuItem
        eomnuSupressImages = TryCast(EO.Wpf.UIElementHelper.GetVisualChild(Me.mainTabs, "eomnuSupressImages"), EO.Wpf.MenuItem)


        ' The window field is a Boolean, but each page stores an Integer: 1 for images on and -1
        ' for off. A checked item gives m_useImages = False and the value -1.
        m_useImages = Not eomnuSupressImages.IsChecked
        Dim intUsehImages As Integer = IIf(m_useImages, 1, -1)
        Dim bo_thisTId_Only As Boolean = True
        ' The prompt appears only with more than one page. Yes updates every tab, and No or a
        ' single page falls through to update just the current tab.
        If m_Pages.Count > 1 Then
            Dim Msg As String = CStr(IIf(m_useImages, "Reload all tabs with images?", "Reload all tabs suppressing images?"))
            Dim result As MessageBoxResult = System.Windows.MessageBox.Show(Msg, App.Name, MessageBoxButton.YesNo, MessageBoxImage.Question)
            If result = MessageBoxResult.Yes Then
                For Each itm As WebViewItem In m_WebViewsHost.Items
                    ' Tabs whose setting already matches are not reloaded. Only changed tabs
                    ' reload, and every tab's menu item state is refreshed.
                    If Not itm.Page.m_useImages = intUsehImages Then
                        itm.Page.m_useImages = intUsehImages
                        itm.Page.WebView.Reload()
                    Else
                        itm.Page.m_useImages = intUsehImages
                    End If

                    EnableTabNoImageMenuItem(itm, Not Me.m_useImages)
                Next
                ' Skips the current-page-only branch, because the current tab was already covered
                ' by the loop.
                bo_thisTId_Only = False
            End If
        End If
        If bo_thisTId_Only Then
            ' In this branch the current page always reloads, even when its setting was already
            ' equal.
            m_CurPage.m_useImages = intUsehImages
            EnableTabNoImageMenuItem(Me.m_WebViewsHost.SelectedItem, Not Me.m_useImages)
            m_CurPage.WebView.Reload()
        End If
    End Sub

    Private Sub mnuViewSource_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_CurPage.WebView.ExecCommand(132)
    End Sub

    Private Sub AttachPage(ByVal page As WebPage)
        ' The m_attached guard prevents subscribing twice, which would make each handler run twice
        ' per event.
        If Not page.m_attached Then
            AddHandler page.WebView.Activate, AddressOf WebView_Activate
            AddHandler page.WebView.AfterReceiveHeaders, AddressOf WebView_AfterReceiveHeaders
            AddHandler page.WebView.BeforeContextMenu, AddressOf WebView_BeforeContextMenu
            AddHandler page.WebView.BeforeDownload, AddressOf WebView_BeforeDownload
            AddHandler page.WebView.BeforeSendHeaders, AddressOf WebView_BeforeSendHeaders
            AddHandler page.WebView.BeforeRequestLoad, AddressOf WebView_BeforeRequestLoad
            AddHandler page.WebView.CanGoBackChanged, AddressOf WebView_CanGoBackChanged
            AddHandler page.WebView.CanGoForwardChanged, AddressOf WebView_CanGoForwardChanged
            AddHandler page.WebView.Command, AddressOf WebView_Command
            AddHandler page.WebView.DownloadCanceled, AddressOf WebView_DownloadCanceled
            AddHandler page.WebView.DownloadCompleted, AddressOf WebView_DownloadCompleted
            AddHandler page.WebView.GotFocus, AddressOf WebView_GotFocus
            AddHandler page.WebView.IsReadyChanged, AddressOf WebView_IsReadyChanged
            AddHandler page.WebView.IsLoadingChanged, AddressOf WebView_IsLoadingChanged
            AddHandler page.WebView.JSDialog, AddressOf WebView_JSDialog
            AddHandler page.WebView.JSExtInvoke, AddressOf WebView_JSExtInvoke
            AddHandler page.WebView.LaunchUrl, AddressOf WebView_LaunchUrl
            AddHandler page.WebView.LoadFailed, AddressOf WebView_LoadFailed
            AddHandler page.WebView.MouseClick, AddressOf WebView_MouseClick
            AddHandler page.WebView.MouseDown, AddressOf WebView_MouseDown
            AddHandler page.WebView.MouseEnter, AddressOf WebView_MouseEnter
            AddHandler page.WebView.NewWindow, AddressOf WebView_NewWindow
            AddHandler page.WebView.RenderUnresponsive, AddressOf WebView_RenderUnresponsive
            AddHandler page.WebView.StatusMessageChanged, AddressOf WebView_StatusMessageChanged
            AddHandler page.WebView.ScriptCallDone, AddressOf WebView_ScriptCallDone
            AddHandler page.WebView.RequestPermissions, AddressOf WebView_RequestPermissions
            AddHandler page.WebView.UrlChanged, AddressOf WebView_UrlChanged
            AddHandler page.WebView.ZoomFactorChanged, AddressOf WebView_ZoomFactorChanged

            AddHandler page.WebControl.DOMIsReady, AddressOf WebViewTool_DOMIsReady

            ' Direct the new web page to current state of the page.
            WebView_UrlChanged(page.WebView, EventArgs.Empty)
            ' These handlers read m_CurPage rather than sender, so calling them here refreshes the
            ' buttons and loading state for the current tab, whichever page is attached.
            WebView_IsLoadingChanged(page.WebView, EventArgs.Empty)
            WebView_CanGoForwardChanged(page.WebView, EventArgs.Empty)
            WebView_CanGoBackChanged(page.WebView, EventArgs.Empty)

            ' Panes that are open also attach to the page. Panes created later are not attached
            ' here.
            If m_ConsolePane IsNot Nothing Then
                m_ConsolePane.Attach(page)
            End If
            If m_ObjectsPane IsNot Nothing Then
                m_ObjectsPane.Attach(page)
            End If

            ' Set only after all handlers are added, so DetachPage removes handlers only for pages
            ' that completed attachment.
            page.m_attached = True
        End If
    End Sub
    Private Sub DetachPageOnClose(ByVal page As WebPage)
        ' Removes the LoadCompleted handler, which AttachPage does not add.
        RemoveHandler page.WebView.LoadCompleted, AddressOf WebView_LoadCompleted

        If Not m_closing Then
            If Not m_bo_InPrivate Then
                ' The index comes from m_Pages, so the page must still be in that list when this
                ' runs. The closure is not recorded while the window itself is closing or in
                ' private mode.
                m_browserState.ClosePage(m_Pages.IndexOf(page))
            End If
        End If

        ' The web view is closed before the page object itself.
        page.WebView.Close(True)

        page.Close()
    End Sub
    Private Sub DetachPage(ByVal page As WebPage)
        ' Removes the same events AttachPage adds, in a different order. An event added there must
        ' be removed here too, or a detached page keeps calling this window.
        If page.m_attached Then
            RemoveHandler page.WebView.Activate, AddressOf WebView_Activate
            RemoveHandler page.WebView.AfterReceiveHeaders, AddressOf WebView_AfterReceiveHeaders
            RemoveHandler page.WebView.BeforeContextMenu, AddressOf WebView_BeforeContextMenu
            RemoveHandler page.WebView.BeforeDownload, AddressOf WebView_BeforeDownload
            RemoveHandler page.WebView.BeforeSendHeaders, AddressOf WebView_BeforeSendHeaders
            RemoveHandler page.WebView.BeforeRequestLoad, AddressOf WebView_BeforeRequestLoad
            RemoveHandler page.WebView.CanGoBackChanged, AddressOf WebView_CanGoBackChanged
            RemoveHandler page.WebView.CanGoForwardChanged, AddressOf WebView_CanGoForwardChanged
            RemoveHandler page.WebView.Command, AddressOf WebView_Command
            RemoveHandler page.WebView.DownloadCanceled, AddressOf WebView_DownloadCanceled
            RemoveHandler page.WebView.DownloadCompleted, AddressOf WebView_DownloadCompleted
            RemoveHandler page.WebView.IsLoadingChanged, AddressOf WebView_IsLoadingChanged
            RemoveHandler page.WebView.JSDialog, AddressOf WebView_JSDialog
            RemoveHandler page.WebView.JSExtInvoke, AddressOf WebView_JSExtInvoke
            RemoveHandler page.WebView.LaunchUrl, AddressOf WebView_LaunchUrl
            RemoveHandler page.WebView.LoadFailed, AddressOf WebView_LoadFailed
            RemoveHandler page.WebView.MouseEnter, AddressOf WebView_MouseEnter
            RemoveHandler page.WebView.NewWindow, AddressOf WebView_NewWindow
            RemoveHandler page.WebView.ScriptCallDone, AddressOf WebView_ScriptCallDone
            RemoveHandler page.WebView.StatusMessageChanged, AddressOf WebView_StatusMessageChanged
            RemoveHandler page.WebView.RenderUnresponsive, AddressOf WebView_RenderUnresponsive
            RemoveHandler page.WebView.RequestPermissions, AddressOf WebView_RequestPermissions
            RemoveHandler page.WebView.UrlChanged, AddressOf WebView_UrlChanged
            RemoveHandler page.WebView.GotFocus, AddressOf WebView_GotFocus
            RemoveHandler page.WebView.IsReadyChanged, AddressOf WebView_IsReadyChanged
            RemoveHandler page.WebView.MouseClick, AddressOf WebView_MouseClick
            RemoveHandler page.WebView.MouseDown, AddressOf WebView_MouseDown
            RemoveHandler page.WebView.ZoomFactorChanged, AddressOf WebView_ZoomFactorChanged

            RemoveHandler page.WebControl.DOMIsReady, AddressOf WebViewTool_DOMIsReady

            ' Clearing the flag lets a later AttachPage subscribe the page again.
            page.m_attached = False
        End If
    End Sub
#End Region

#Region ":: On Event Methods"
    ' on Event methods-------------------------------------------
    Sub WebViewTool_DOMIsReady(webView As EO.WebBrowser.WebView)
        ' Work happens only while m_freeze is set. A lowest-priority thread merely posts
        ' DOMIsReadyThread2 back to the dispatcher.
        If m_freeze Then
            Dim thread As New Thread(AddressOf DOMIsReadyThread)
            thread.Priority = ThreadPriority.Lowest
            thread.Start(webView)
        End If
    End Sub
    Private Sub DOMIsReadyThread(webView As EO.WebBrowser.WebView)
        ' SystemIdle priority defers the handling until the UI thread is idle, and it runs there,
        ' so web view properties are read on the dispatcher thread.
        Me.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New ParameterizedThreadStart(AddressOf DOMIsReadyThread2), webView)
    End Sub
    Private Sub DOMIsReadyThread2(ByVal webView As EO.WebBrowser.WebView)
        Dim page As WebPage
        ' For a page with an empty URL that cannot evaluate script, that page becomes m_quotePage.
        ' The other branches do nothing.
        If webView.Url = "" Then
            page = GetPageByWebView(webView)
            If webView.CanEvalScript Then
            Else
                m_quotePage = page
            End If
        ElseIf webView.Url <> "" And Not webView.Url.ToLower.StartsWith("file") Then
        End If
    End Sub
    Private Sub WebView_FaviconChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Same deferral pattern as DOMIsReady: the favicon work is handed to a lowest-priority
        ' thread only while m_freeze is set.
        If m_freeze Then
            Dim thread As New Thread(AddressOf ChangeWebPageFavIconThread)
            thread.Priority = ThreadPriority.Lowest
            thread.Start(sender)
        End If
    End Sub
    Private Sub WebView_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        ' Any focus on a web view hides the address suggestion list.
        ShowAddressList(False)
    End Sub
    Private Sub WebView_IsReadyChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim wv As WebView
        wv = CType(sender, WebView)
        If wv.IsReady And wv.Url = "about:blank" Then
        End If
    End Sub
    Private Sub WebView_MouseClick(ByVal webView As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Private Sub WebView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A middle click opens the current page's status message text in a new tab if it is
        ' non-empty. A right click stores the location for later use. Any button hides the address
        ' list.
        If e.Button = Forms.MouseButtons.Middle Then
            Dim url As String = m_CurPage.WebView.StatusMessage
            If Not url = "" Then
                AddTab(url, Nothing, True)
            End If
        ElseIf e.Button = Forms.MouseButtons.Right Then
            m_mousePoint = e.Location
        End If
        ShowAddressList(False)
    End Sub
    Private Sub WebView_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        If IsWindowAtForeground(Me) Then
        End If
    End Sub
    Private Sub WebView_RenderUnresponsive(ByVal sender As Object, ByVal e As EO.WebBrowser.RenderUnresponsiveEventArgs)
        Dim webView As WebView = CType(sender, WebView)
        ' Choosing No calls this window's Close(True). Yes keeps waiting and changes nothing.
        If System.Windows.MessageBox.Show(Me, String.Format("Page '{0}' has become unresponsive. Do you want to continue to wait for it to become responsive? Click 'Yes' to continue to wait, click 'No' to kill the page.", webView.Title), "Page Unresponsive", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
            Me.Close(True)
        End If
    End Sub
    Private Sub WebView_UrlChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim webView As WebView = CType(sender, WebView)

        ' Because And does not short-circuit, IsPayPalUrl is evaluated even when the URL length is
        ' 0 or 1.
        If webView.Url.Length > 1 And WebViewTool.IsPayPalUrl(webView.Url) Then
            webView.CustomUserAgent = Nothing 'Fix paypal recognizing Dortelio as a moblile browser
        End If

        ' The address bar follows only the current page. about:blank shows an empty address and
        ' clears the tab title.
        If m_CurPage.WebView.Equals(webView) Then
            If webView.Url = "about:blank" Then
                m_txtUrl.Text = ""
                m_CurPage.Title = ""
            Else
                m_txtUrl.Text = webView.Url
            End If
            ' Focus moves into the page only when this window is in the foreground, so background
            ' windows do not take focus.
            If IsWindowAtForeground(Me) Then
                m_CurPage.WebView.SetFocus()
            End If
        End If
        If Not m_bo_InPrivate Then
            ' Outside private mode, the new URL is stored under the page's index, so the saved
            ' state follows navigation.
            m_browserState.ChangeUrl(GetPageIndexByWebView(webView), webView.Url)
        End If
        ' Reset the address bar background.
        m_txtUrl.Background = Brushes.White
        ' History is recorded only for real URLs. Blank pages and empty addresses are skipped.
        If Not webView.Url = "about:blank" And Not webView.Url = "" Then
            Dim page As WebPage
            page = GetPageByWebView(sender)
            page.AddPageHistoryIfNeed(False, webView.Url)
        End If
    End Sub
    Private Sub WebView_ZoomFactorChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not m_bo_InPrivate Then
            Dim webView As WebView = CType(sender, WebView)
            ' Zoom is stored as a percentage, so a factor of 1.25 is saved as 125.
            m_browserState.ChangeZoom(GetPageIndexByWebView(webView), webView.ZoomFactor * 100.0)
        End If
    End Sub
    Private Sub WebView_IsLoadingChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The objects pane detaches while the current page loads and reattaches to it when loading
        ' ends. This is decided by m_CurPage, not by the page that raised the event.
        If m_CurPage.WebView.IsLoading Then
            If Me.m_ObjectsPane IsNot Nothing Then
                m_ObjectsPane.Attach(Nothing)
            End If
        Else
            If Me.m_ObjectsPane IsNot Nothing Then
                m_ObjectsPane.Attach(m_CurPage)
            End If
        End If

        If m_CurPage.WebView.IsReady Then
        End If

        ' The status text is refreshed for every loading change, with this window passed as
        ' sender.
        WebView_StatusMessageChanged(Me, EventArgs.Empty)

        If m_CurPage.m_ui IsNot Nothing Then
            ' The page that raised the event is handed to the current page's UI object, which may
            ' differ from the current page.
            m_CurPage.m_ui.UseIsLoadingEvent(sender)
        End If

    End Sub
    Private Sub WebView_CanGoBackChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Both navigation buttons mirror the current page, whichever page raised the event.
        m_btnGoBack.IsEnabled = m_CurPage.WebView.CanGoBack
    End Sub
    Private Sub WebView_CanGoForwardChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        m_btnGoForward.IsEnabled = m_CurPage.WebView.CanGoForward
    End Sub
    Public Sub WebView_NewWindow(sender As Object, e As NewWindowEventArgs)
        ' Resetting the event makes code waiting on m_eventCanAddNewTab block until the new tab is
        ' fully added. Set at the end releases it.
        Me.m_eventCanAddNewTab.Reset()
        Dim webViewItem As WebViewItem = Me.NewWebViewItem(e.WebView)
        m_WebViewsHost.Items.Add(webViewItem)
        ' The item is added to the host and to m_Pages together, so page indices stay aligned with
        ' tab indices and browser state.
        m_Pages.Add(webViewItem.Page)
        If Not Me.m_bo_InPrivate Then
            Me.m_browserState.OpenPage()
        End If
        ' Selects the new tab as the last index: with three pages before the popup, index 3 is
        ' selected.
        mainTabs.SelectedIndex = m_Pages.Count - 1
        ' Accepting tells the browser that the popup's web view is now hosted in the new tab.
        e.Accepted = True
        Me.m_eventCanAddNewTab.[Set]()
    End Sub
#End Region ':: On Event Methods

#Region ":: Private Methods"


#End Region ':: Private Methods

#Region ":: Full Screen Mode"
#End Region

End Class
