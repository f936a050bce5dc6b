' Menu commands for the main browser window are handled here. When the menu opens, the tooltip
' switch on a fixed set of named menu items is brought in line with the global
' g_boDisplayTextDescriptionsUnderButtons flag. Tab-header context commands find the clicked tab's
' WebPage by climbing the sender's templated parents, then pass the work to that page's m_ui.
' Other commands act on the shared state m_CurPage, m_Pages, m_WebViewsHost, m_DockContainer and
' m_EOEngine, or open singleton dialogs. Clearing the cache stops the browser engine and rebuilds
' the window from tabs and geometry captured beforehand.
Imports System.Collections.ObjectModel
Imports System.IO
Imports EO.WebBrowser
Imports EO.WebEngine
Imports EO.WebBrowser.DOM
Imports EO.Wpf
Imports EO.WebBrowser.Wpf
Imports System.Xml
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Threading
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports EO.Base

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IMyWindow


#Region "Menu SubRoutines"

    ''' <summary>
    ''' Runs on every menu open, so a change to g_boDisplayTextDescriptionsUnderButtons takes effect
    ''' the next time the menu is shown. Each item is looked up by name in the visual tree of
    ''' mainTabs, and its ToolTipService setting is written only when it differs from the flag. A
    ''' new menu item needs its own block here to follow the flag.
    ''' </summary>
    Private Sub Menu_Opened(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTemp As EO.Wpf.MenuItem

        ' The name string must match the element name that UIElementHelper.GetVisualChild searches
        ' for under mainTabs. TryCast gives Nothing when the found element is not an
        ' EO.Wpf.MenuItem.
        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuAddNewFrom"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuHyperMode"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuVisualHistory"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuFavorites"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuMagicCopyMode"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuSaveExportConfig"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuLoadImportConfig"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuHomePageScheduler"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuSuppressAds"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuSupressImages"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuScreenshotBrowser"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuPrivateMode"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuDownloads"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuParallelSearch"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuSelectSearchEngines"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuOptions"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuAdvertiseYOURWebsite"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuDeveloper"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

        oTemp = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuAbout"), EO.Wpf.MenuItem)
        If ToolTipService.GetIsEnabled(oTemp) <> g_boDisplayTextDescriptionsUnderButtons Then
            ToolTipService.SetIsEnabled(oTemp, g_boDisplayTextDescriptionsUnderButtons)
        End If

    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        DemoAbout(Nothing)

    End Sub

    ''' <summary>
    ''' AddSiteWindow.Instance receives this window as its owner argument; the same pattern is used
    ''' for the scheduler and the configuration dialogs below.
    ''' </summary>
    Private Sub mnuAddNewFrom_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        AddSiteWindow.Instance(Me)

    End Sub

    Private Sub mnuAddToBookmarks_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' sender is typed Object, so this chain is late-bound. Two templated parents above the
        ' clicked menu item must be the EO TabItem whose Content is a WebPage. This is how
        ' tab-header commands act on the tab that was right-clicked rather than on m_CurPage, and
        ' changing the tab header template's nesting breaks every handler that uses this chain.
        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        AddSiteToBookmarks(page)

    End Sub

    Private Sub mnuAddToFavorite_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        AddSiteToFavorites(page)

    End Sub

    ''' <summary>
    ''' Wraps the single URL in a collection because LoadWebpage takes a list. The tab selection
    ''' afterwards assumes LoadWebpage appended the new page as the last item of mainTabs.
    ''' </summary>
    Private Sub mnuAdvertiseYOURWebsite_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Dim tempArr As New Collection(Of String)

        tempArr.Add(g_advertiseBusiness)

        LoadWebpage(tempArr, False)

        mainTabs.SelectedIndex = mainTabs.Items.Count - 1

    End Sub

    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ShowAddressList(False)

    End Sub

    ''' <summary>
    ''' There are two paths: one for a window that runs its own engine (m_EOEngine set) and one for
    ''' the shared Engine.Default. Both capture the open tabs and window geometry, stop the engine,
    ''' and reopen everything in a new MainWindow.
    ''' </summary>
    Private Sub mnuClearCache_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' CodeBase is a URI string. Converting it through Uri.LocalPath gives a file-system path,
        ' which is needed for the process-name lookup and for the layout file directory.
        Dim strModulePath As String = System.Reflection.Assembly.GetEntryAssembly.GetName.CodeBase
        strModulePath = New Uri(strModulePath).LocalPath

        If m_EOEngine IsNot Nothing Then

            Dim strAcceptanceMessage As String = "Cache cleaning will close and reopen all webpages." + vbCrLf + vbCrLf + "Continue?"

            If MessageBox.Show(strAcceptanceMessage, "Action Validation", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

                ' Cleanup is attempted only when the engine's cache folder exists on disk.
                If Directory.Exists(m_EOEngine.CachePath) Then
                    Engine.CleanUpCacheFolders(m_EOEngine.CachePath, CType(1, CacheFolderCleanUpPolicy))
                End If

                ' Tabs and geometry are read before the engine is stopped, so the new window can
                ' reopen the same pages at the same place. Assigning the Double
                ' Top/Left/Width/Height values to Integer rounds them.
                Dim tabs As Collection(Of SavedTab) = Me.GetTabs
                Dim iTop As Integer = Me.Top
                Dim iLeft As Integer = Me.Left
                Dim iWidth As Integer = Me.Width
                Dim iHeight As Integer = Me.Height
                Dim uiState As String = Me.WindowState.ToString

                m_EOEngine.Stop(True)

                ' The constructor's first argument is True on this own-engine path and False on
                ' the default-engine path. The window is shown and hidden once before LoadConfig
                ' so its visual tree exists while tabs are restored, then shown for the user.
                With New MainWindow(True, "", "")
                    ' SavedGroup is built with Date.MinValue and an empty name, so it carries only
                    ' position, size and window state for LoadConfig.
                    Dim g As New SavedGroup(Date.MinValue, "", iTop, iLeft, iWidth, iHeight, uiState, False)
                    .Show()
                    .Hide()
                    .LoadConfig(g, tabs, False)
                    .Show()
                End With

            End If

        Else

            Dim strAcceptanceMessage As String = "Cache cleaning will close and reopen all webpages." + vbCrLf + vbCrLf + "Continue?"

            ' Counts running processes with the same executable name. Other instances share the
            ' default engine's cache, so the message is extended when more than one is found; for
            ' example, two running instances give a count of 2 and the longer warning.
            Dim _proc() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(strModulePath))
            If _proc.Count > 1 Then
                strAcceptanceMessage = "Multi-Zoom Browser has multiple Instances. Clearing cache will affect other intances as well." + vbCrLf + vbCrLf + "Cache cleaning will close and reopen all webpages." + vbCrLf + vbCrLf + "Continue?"
            End If
            If MessageBox.Show(strAcceptanceMessage, "Action Validation", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then

                If Directory.Exists(Engine.Default.CachePath) Then
                    Engine.CleanUpCacheFolders(CType(1, CacheFolderCleanUpPolicy))
                End If

                ' The path is joined by plain string concatenation with no separator added, so
                ' LayoutFileName must begin with a path separator.
                Dim layoutFilePath As String = Path.GetFullPath(Path.GetDirectoryName(strModulePath)) + LayoutFileName

                Dim tabs As Collection(Of SavedTab) = Me.GetTabs
                Dim iTop As Integer = Me.Top
                Dim iLeft As Integer = Me.Left
                Dim iWidth As Integer = Me.Width
                Dim iHeight As Integer = Me.Height
                Dim uiState As String = Me.WindowState.ToString

                ' The saved layout file is deleted only if it exists, before the default engine is
                ' stopped and the window rebuilt.
                If IO.File.Exists(layoutFilePath) Then
                    IO.File.Delete(layoutFilePath)
                End If

                ' AllowRestart is set before Stop so the shared default engine can be started
                ' again for the new window after it has been stopped.
                Engine.Default.AllowRestart = True
                Engine.Default.Stop(True)

                With New MainWindow(False, "", "")
                    Dim g As New SavedGroup(Date.MinValue, "", iTop, iLeft, iWidth, iHeight, uiState, False)
                    .Show()
                    .Hide()
                    .LoadConfig(g, tabs, False)
                    .Show()
                End With

            End If

        End If

    End Sub

    ''' <summary>
    ''' Walks the pages from last to first, closing each until it reaches the current page, so every
    ''' tab after the current one closes. For example, with pages A, B, C, D and B current, D and C
    ''' are closed and the loop returns at B. If m_CurPage is not in m_Pages, every page is closed.
    ''' </summary>
    Private Sub mnuCloseAllAfterTab_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        For Each item As WebPage In m_Pages.Reverse

            If m_CurPage Is item Then
                Return
            End If
            item.WebView.Close(True)

        Next

    End Sub

    ''' <summary>
    ''' Closes every page except the current one; comparison is by reference.
    ''' </summary>
    Private Sub mnuCloseAllExceptTab_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        For Each item As WebPage In m_Pages

            If Not (m_CurPage Is item) Then
                item.WebView.Close(True)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Walks the pages forward and stops at the current one, so only earlier tabs close. For
    ''' example, with pages A, B, C, D and C current, A and B are closed.
    ''' </summary>
    Private Sub mnuCloseAllBeforeTab_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        For Each item As WebPage In m_Pages

            If m_CurPage Is item Then
                Return
            End If
            item.WebView.Close(True)

        Next

    End Sub

    ''' <summary>
    ''' After every page is closed, a blank tab is added so the window keeps at least one page.
    ''' </summary>
    Private Sub mnuCloseAllTab_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        For Each item As WebPage In m_Pages
            item.WebView.Close(True)
        Next

        AddTab("", Nothing, True)

    End Sub

    Private Sub mnuCloseTab_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_CurPage.WebView.Close(False)

    End Sub

    ''' <summary>
    ''' Shows the Console dock item and attaches the current page to it when there is one.
    ''' </summary>
    Private Sub mnuConsole_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_DockContainer.ActivateItem("Console")

        If m_CurPage IsNot Nothing Then
            m_ConsolePane.Attach(m_CurPage)
        End If

        ' Moves the pane to the top-left corner while keeping the differences between opposite
        ' margins. For example, a margin of (10, 5, 30, 20) becomes (0, 0, 20, 15).
        Dim iRight As Integer = m_ConsolePane.Margin.Right - m_ConsolePane.Margin.Left
        Dim iBottom As Integer = m_ConsolePane.Margin.Bottom - m_ConsolePane.Margin.Top
        m_ConsolePane.Margin = New Thickness(0, 0, iRight, iBottom)

    End Sub

    Private Sub mnuDeveloper_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub

    Private Sub mnuDownloads_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        HandleDockItem("Downloads")

    End Sub

    Private Sub mnuDebugUI_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_CurPage.WebView.ShowDebugUI()

    End Sub

    ''' <summary>
    ''' Activates the dock item whose id is WebViewItemIdPrefix plus the sample URL, keeps mainTabs
    ''' on the same index as m_WebViewsHost, then navigates the page at that index. This relies on
    ''' m_Pages and m_WebViewsHost sharing the same index order.
    ''' </summary>
    Private Sub mnuEmbeddedPage_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim url As String = "sample://embedded_page/index.html"

        m_DockContainer.ActivateItem(WebViewItemIdPrefix & url)
        mainTabs.SelectedIndex = m_WebViewsHost.SelectedItemIndex

        '
        ' Navigate the page to this URL
        '
        m_Pages(m_WebViewsHost.SelectedItemIndex).WebView.Url = url

    End Sub

    ''' <summary>
    ''' Unlike the other export handlers, this one passes Nothing instead of forwarding sender and
    ''' e.
    ''' </summary>
    Private Sub mnuSaveAsPDF_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        page.m_ui.MenuSavePageAsPDFClick(Nothing, Nothing)

    End Sub

    Private Sub mnuSaveAsWord_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        page.m_ui.MenuSavePageAsDocClick(sender, e)

    End Sub

    Private Sub mnuExportToRTF_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        page.m_ui.MenuExportPageToRTFClick(sender, e)

    End Sub

    Private Sub mnuExportToTXT_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        page.m_ui.MenuExportPageToTXTClick(sender, e)

    End Sub

    Private Sub mnuExportToHTML_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content

        page.m_ui.MenuExportPageToHTMLClick(sender, e)

    End Sub

    ''' <summary>
    ''' Calls the JavaScript function displayDotNetVersion on the embedded sample page, passing the
    ''' CLR version string. It leaves with a message if the wrong page is selected, if the DOM
    ''' window is not available yet, or if the function is missing.
    ''' </summary>
    Private Sub mnuJSFunction_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim page As WebPage = m_Pages(m_WebViewsHost.SelectedItemIndex)

        If page.WebView.Url <> "sample://embedded_page/index.html" Then
            MessageBox.Show(Me, "Please open and select the ""Embedded Page Sample"" sample page first.", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        Dim dom As JSObject = page.WebView.GetDOMWindow()

        If dom Is Nothing Then
            MessageBox.Show(Me, "Can not get the JavaScript window object (the page may not have been fully loaded yet, please try again later).", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        Dim func As JSFunction = TryCast(dom("displayDotNetVersion"), JSFunction)

        If func Is Nothing Then
            MessageBox.Show(Me, "Function ""displayDotNetVersion"" does not exist in the page.", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return
        End If

        Dim param As String = Environment.Version.ToString()

        Try
            ' Any exception from the invocation or from result.ToString(), including a Nothing
            ' result, is caught and shown as an error message.
            Dim result As Object = func.Invoke(dom, param)
            MessageBox.Show(Me, "JavaScript function ""displayDotNetVersion"" called and returned " + result.ToString(), App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
        Catch ex As Exception
            MessageBox.Show(Me, "An error has occurred: " + ex.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the clicked tab's page in m_WebViewsHost before the screenshot, so the command runs
    ''' against the tab that was right-clicked rather than the previously current one.
    ''' </summary>
    Private Sub mnuTabHeaderMakeScreenshot_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim oTempTabItem As EO.Wpf.TabItem = sender.TemplatedParent.TemplatedParent
        Dim page As WebPage = oTempTabItem.Content
        m_WebViewsHost.SelectedItemIndex = GetPageIndexByWebView(page.WebView)

        page.m_ui.MenuScreenshotPageClick(sender, e)

    End Sub

    ''' <summary>
    ''' Reuses the favorite button's handler with no sender or arguments, so that handler must not
    ''' depend on them.
    ''' </summary>
    Private Sub mnuFavorites_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        btnFavorite_Click(Nothing, Nothing)
    End Sub

    Private Sub mnuHomePageScheduler_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        HomePagesScheduler.Instance(Me)

    End Sub

    ''' <summary>
    ''' Toggles the HyperTouch flag and shows or hides the window to match its new value.
    ''' </summary>
    Private Sub mnuHyperMode_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_boHyperTouchIsVisible = Not m_boHyperTouchIsVisible

        If m_boHyperTouchIsVisible Then
            ShowHypertouchWindow()
        Else
            HideHypertouchWindow()
        End If

    End Sub

    Private Sub mnuLoadImportConfig_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The flag is set before the load dialog opens, so code that checks m_isConfigLoading sees
        ' that a load is in progress.
        m_isConfigLoading = True
        LoadConfiguration.Instance(Me)

    End Sub

    ''' <summary>
    ''' Reads the checked state from the named menu item in the mainTabs template, which is already
    ''' toggled by the click, and stores it in m_isMagicCopyMode.
    ''' </summary>
    Private Sub mnuMagicCopyMode_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Dim mnuMagicCopyMode As EO.Wpf.MenuItem = TryCast(UIElementHelper.GetVisualChild(mainTabs, "eomnuMagicCopyMode"), EO.Wpf.MenuItem)
        m_isMagicCopyMode = mnuMagicCopyMode.IsChecked

        If mnuMagicCopyMode.IsChecked = True Then

            ' The options dialog is modal, so the clipboard is cleared and polling begins only
            ' after it closes.
            Dim d As New OptionsForQuotesInsertionWindow
            d.Owner = Me
            d.ShowDialog()

            Clipboard.Clear()

            ' A WinForms timer raises Tick on the UI thread every 200 ms to run MagicCopyTimer. A
            ' new timer is created each time the mode is switched on.
            m_magicCopyTimer = New System.Windows.Forms.Timer
            AddHandler m_magicCopyTimer.Tick, AddressOf MagicCopyTimer
            m_magicCopyTimer.Interval = 200
            m_magicCopyTimer.Start()

        Else
            ' Disposing the timer stops its ticks when the mode is switched off.
            m_magicCopyTimer.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Images are turned off for the current page with -1 and on with 1. The page is reloaded so
    ''' the new setting applies to its content.
    ''' </summary>
    Private Sub contextMenuNoImages_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        '
        ' If the Checked property is true then we disable images.
        '
        Dim mi As System.Windows.Controls.MenuItem = DirectCast(sender, System.Windows.Controls.MenuItem)

        If mi.IsChecked Then
            m_CurPage.m_useImages = -1
        Else
            m_CurPage.m_useImages = 1
        End If
        m_CurPage.WebView.Reload()

    End Sub

    ''' <summary>
    ''' Same pattern as the console: the Objects dock item is activated and attached to the current
    ''' page when one exists.
    ''' </summary>
    Private Sub mnuObjects_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_DockContainer.ActivateItem("Objects")
        If m_CurPage IsNot Nothing Then
            m_ObjectsPane.Attach(m_CurPage)
        End If

    End Sub

    ''' <summary>
    ''' Opens the options window owned by this window; -1 is passed as the second argument.
    ''' </summary>
    Private Sub mnuOptions_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        Options.Show(Me, -1)

    End Sub

    Private Sub mnuOpenQuotesFolderClick(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_CurPage.m_ui.OpenQuotesFolder()

    End Sub

    ''' <summary>
    ''' Opens g_presetsPage in a new tab through the same AddTab call that the close-all command
    ''' uses for its blank tab.
    ''' </summary>
    Private Sub mnuPresets_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        AddTab(g_presetsPage, Nothing, True)

    End Sub

    Private Sub mnuPrint_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        m_CurPage.WebView.ExecCommand(131)

    End Sub

    Private Sub mnuSaveExportConfig_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        SaveConfiguration.Instance(Me)

    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Does the same as mnuHomePageScheduler_Click, so both menu entries open the same scheduler
    ''' dialog.
    ''' </summary>
    Private Sub mnuScheduleHomePage_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        HomePagesScheduler.Instance(Me)

    End Sub

#End Region

#Region "UI"

#End Region

#Region "Console, Object Browser, and Objects view Support"


    '
    ' Create and attach the page to the console
    '

    '
    ' Create and attach the page to the object browser
    '

#End Region

#Region "Pages"



#End Region

#Region "EO Tool bar"

#End Region

End Class
