' Partial class of the main browser window. It registers browser commands shared by every window,
' holds the window's state, opens and finds tabs, saves the session in the background and reacts
' to window messages. Each tab is a WebViewItem added both to m_WebViewsHost and to m_Pages, and
' m_Pages is bound to mainTabs on the first activation. m_browserState is told about opened pages
' and asked to save only when m_bo_InPrivate is False. Worker threads wait on m_eventCanAutoSave
' or m_eventCanAddNewTab, then pass their work back to the UI thread at SystemIdle priority; the
' window message hook sets and resets the first of these handles.
Imports System.Threading
Imports System.IO
Imports EO.WebBrowser
Imports System.Windows.Media.Animation
Imports EO.Dortelio.WebControlEx

Imports System.Windows.Threading
Imports System.Runtime.InteropServices
Imports EO.WebEngine
Imports EO.Wpf
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Media
Imports EO.Pdf
Imports System.Windows.Threading.Dispatcher
Imports EO
Imports System.Security.Permissions
Imports EO.WebBrowser.ColorSchemeType
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports System.Management
Imports System.Xml
Imports System.Windows.Interop
Imports System.Runtime.InteropServices.Marshal

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IMyWindow

    ''' <summary>
    ''' Used as the complete dock item id that ActivateProc activates when there are no web views
    ''' yet.
    ''' </summary>
    Private Const WebViewItemIdPrefix As String = "WebView:"
    Private Const LayoutFileName As String = "Dortelio.UILayout.xml"

    ''' <summary>
    ''' Each Shared initializer registers its command name with the browser once, when the class is
    ''' first used, so every window shares the same command ids.
    ''' </summary>
    Shared m_nReferencesCommand As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("references")
    Shared m_nFindCommand As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("find")
    Shared m_nCopySelectionAsHTML As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("copy_selection_as_html")
    Shared m_nPasteSelectionAsHTML As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("paste_selection_as_html")
    Shared m_nQuoteSelection As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("quote_selection")
    Shared m_nMagicCopy As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("magic_copy")
    Shared m_nSaveSelectionAsDoc As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("SaveSelectionAsMSWordDocument")
    Shared m_nExportSelectionToRTF As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ExportSelectionToRTF")
    Shared m_nExportSelectionToHTML As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ExportSelectionToHTML")
    Shared m_nExportSelectionToTXT As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ExportSelectionToTXT")

    Shared m_nSaveAsPDF As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("SavePageAsPDFDocument")
    Shared m_nSaveAsDoc As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("SavePageAsMSWordDocument")
    Shared m_nExportToRTF As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ExportPageToRTF")
    Shared m_nExportToHTML As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ExportPageToHTML")
    Shared m_nExportToTXT As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ExportPageToTXT")
    Shared m_nScreenshotPage As Integer = EO.WebBrowser.CommandIds.RegisterUserCommand("ScreenshotPage")

    Public Shared m_bSync As Boolean = True
    ''' <summary>
    ''' EnableTabNoImageMenuItem reads this value to set the check mark on a tab's no-images menu
    ''' item.
    ''' </summary>
    Public Shared m_useImages As Boolean = True

    Private m_canAutoSave As Boolean
    Private m_canAutoSavePrev As Boolean
    ''' <summary>
    ''' Declared without a type, so it holds an Object; ImportFromFile passes it to CBool, so it
    ''' must hold something convertible to Boolean.
    ''' </summary>
    Public m_deleteGALNENEXFileAfterImport
    ''' <summary>
    ''' Gate for background work: while it is reset, AutoSaveLogic and ChangeWebPageFavIconThread
    ''' block. HwndSourceHookHandler sets it and resets it.
    ''' </summary>
    Private m_eventCanAutoSave As EventWaitHandle
    Private m_browserState As BrowserState
    Private m_closing As Boolean
    Private m_currentPrivateModeCacheDirectory As String
    Public m_isConfigLoading As Boolean
    Private WithEvents sebw As BackgroundWorker
    Private m_bo_InPrivate As Boolean
    Private m_btnGoBack As BareButton
    Private m_btnGoForward As BareButton
    Private WithEvents m_btnMain As BareButton
    Private m_mainSplitView As SplitView
    Private m_bookMarksPanel As StackPanel
    Private m_internalBookmarksPanel As StackPanel
    Private m_panelUI As BookmarkPanelUI
    Private m_bookmarksGrid As Grid
    Public m_externalMoveResize As Boolean
    Public m_txtUrl As System.Windows.Controls.TextBox
    Private m_lblStatus As TextBlock
    Private m_pictureBoxHost As System.Windows.Forms.Integration.WindowsFormsHost
    Private m_pictureBoxStatus As System.Windows.Forms.PictureBox
    Private m_ContentWasRendered As Boolean
    Private m_DockContainer As DockContainer
    Private m_Downloads As DownloadList
    Private m_EOEngine As EO.WebEngine.Engine
    Private m_FileName As String
    Private m_ImportFile As String
    Private m_intSecondsLeftForExportingPageToTXT As Integer
    Private m_LastVisited As Boolean
    Private m_LoadHomeGroup As Boolean
    Private m_LoadLastSavedGroup As Boolean
    Private m_LoadTab As Boolean
    Dim m_CurPage As WebPage
    Dim db As Database
    Public m_WebViewsHost As DockView
    Private m_ToolViews As DockView
    Private m_ConsolePane As ConsolePane
    Private m_ObjectsPane As ObjectsPane
    ''' <summary>
    ''' Becomes mainTabs.ItemsSource in ActivateProc, so an index in this collection is also the
    ''' tab's index; AddTab and CommonQuoteCopy rely on this.
    ''' </summary>
    Private m_Pages As ObservableCollection(Of WebPage)
    Private m_SavingOrConversionResult As Object
    Private m_useAutoSaveThread As Boolean
    Private m_eventCloseWindow As EventWaitHandle
    Private m_TooltipsVisible As Boolean
    Public m_boHyperTouchIsVisible As Boolean
    Private m_VisualHistoryWindow As VisualHistoryWindow
    Public m_isMagicCopyMode As Boolean
    Dim mLastUrl As String
    Dim m_prevURL As String
    Dim m_bParallelSearchOpen As Boolean
    Dim m_displayComputerInfo As Boolean
    Dim m_displayHostDomain As Boolean
    Dim m_magicCopyTimer As System.Windows.Forms.Timer
    Private m_quotePage As WebPage
    Friend WithEvents m_hyperTouchWindow As HypertouchArea
    Friend WithEvents m_referencesWindow As ReferencesWindow
    Private WithEvents Menu1 As EO.Wpf.Menu
    Private m_popupLoadingStatusShouldBeVisible As Boolean
    Dim WithEvents m_addressBox As AddressListBoxPopup
    Dim WithEvents m_statusWindow As MainWindowStatusMessage
    Dim WithEvents m_animationWindow As MainWindowAnimationWindow
    Dim m_ReferencesScriptCall As ScriptCall
    Public m_downloadHistory As DownloadHistory

    Private m_threadAutoSave As Thread
    Private m_lastTimeWindowMoved As DateTime
    Private m_canAutoSaveTimer As System.Threading.Timer
    Private m_freeze As Boolean
    Private m_mousePoint As System.Drawing.Point

    ''' <summary>
    ''' AddNewTabItemThread1 blocks on this handle before any tab requested from the tab strip is
    ''' created.
    ''' </summary>
    Private m_eventCanAddNewTab As EventWaitHandle
    Dim m_windowHookAdded
    Dim m_privateModeMessageDisplayed
    Dim m_displayAnimationWindow

    Private m_slowlyLoadedTabs As Collection(Of SavedTab)
    Private m_slowlyLoadedTabsTimer As System.Threading.Timer
    Private m_slowlyLoadedTabsThread As Thread
    Private m_slowlyLoadedTabsDelay As Integer

#Region "WINDOW PARAMS"

    Private m_config As MainWindowConfig


#End Region


    'Bookmarks functions


#Region "WINDOW PARAMS"

    Dim m_savedFocus As SavedFocus

#End Region

    Private m_stateFlag As Boolean

    Public Const MB_SETFOREGROUND As Long = 65536
    Public Const MB_OK As Long = 0
    Public Const MB_ICONASTERISK As Long = 64

    Private m_parallelSearch As ParallelSearchWindow
    Private m_s_SearchString1 As String
    Private m_s_SearchString2 As String


    ''' <summary>
    ''' Collapses the bookmarks panel to zero height, and only assigns when the panel is not already
    ''' collapsed.
    ''' </summary>
    Private Sub HideBookmarksPanel()

        If (m_bookMarksPanel.Height <> 0) Then
            m_bookMarksPanel.Height = 0
        End If

    End Sub

    Private Sub AddSiteToBookmarks(ByVal page As WebPage)

        App.Instance.m_bookmarksLogic.AddSiteToBookmarks(page.WebControl)

    End Sub

    Public Sub AddSiteToFavorites(ByVal page As WebPage)

        clsFavorite.AddSiteToFavorites(page.WebControl, FavoriteWindow.Instance(Me, Me))

    End Sub

    Public Event WindowInitialised As WindowInitialisedEventHandler

    Public m_startupInfo As StartupInfo

    Private m_startupThread As Thread

    Private m_closeStartupWindow

    Private m_needInitWindow
    Private m_firstActivate

    ''' <summary>
    ''' m_firstActivate is untyped and compared with True, so only the first call does this work;
    ''' later activations pass through.
    ''' </summary>
    Private Sub ActivateProc()

        If m_firstActivate = True Then

            'Setting up a dock container since we need it '20170904
            m_DockContainer = TryCast(UIElementHelper.GetVisualChild(Me.mainTabs, "dockContainer"), DockContainer)

            ' Activates the web view dock item only when the host is missing or empty, so that the
            ' host exists before any tab is added to it.
            If m_WebViewsHost Is Nothing OrElse Not m_WebViewsHost.HasItems Then m_DockContainer.ActivateItem(WebViewItemIdPrefix)
            mainTabs.ItemsSource = m_Pages 'set this late because it autogenerates the firstpage which we don't want

            ' Forces the tab control's template to build now rather than at the next layout pass.
            mainTabs.ApplyTemplate()
            m_firstActivate = False
            ' Show raises this first: the window's parts exist before a page is attached.
            InitWindow3()

        End If

    End Sub

    ''' <summary>
    ''' Runs the wait on m_eventCanAddNewTab on its own thread so the UI thread is not blocked; the
    ''' tab itself is created later by AddNewTabItemThread2 on the UI thread.
    ''' </summary>
    Private Sub AddNewTabItem(ByVal e As EO.Wpf.NewItemRequestedEventArgs)

        Dim tabThread As New Thread(AddressOf AddNewTabItemThread1)
        tabThread.Start(e)

    End Sub

    Private Sub AddNewTabItemThread1(ByVal e As EO.Wpf.NewItemRequestedEventArgs)

        m_eventCanAddNewTab.WaitOne()
        ' SystemIdle priority lets pending input and rendering finish before the tab is created.
        Me.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New ParameterizedThreadStart(AddressOf AddNewTabItemThread2), e)

    End Sub

    ''' <summary>
    ''' Setting e.DataItem hands the new page to the tab control as the requested item. The page is
    ''' added to both collections, then given a history entry, then loaded empty, and is selected
    ''' last.
    ''' </summary>
    Private Sub AddNewTabItemThread2(ByVal e As EO.Wpf.NewItemRequestedEventArgs)

        Dim newItem As WebViewItem = NewWebViewItem(Nothing)
        m_WebViewsHost.Items.Add(newItem)
        e.DataItem = newItem.Page
        m_Pages.Add(newItem.Page)
        If Not m_bo_InPrivate Then m_browserState.OpenPage()
        newItem.Page.AddPageHistoryIfNeed(True, "")
        newItem.Page.LoadEmptyPage()
        mainTabs.SelectedItem = newItem.Page

    End Sub

    ''' <summary>
    ''' When selectNewTab is False, m_browserState is not told about the page and the current
    ''' selection stays. The new page is always last, so with three pages it goes to index 3 and
    ''' SelectedIndex becomes 4 - 1 = 3.
    ''' </summary>
    Public Function AddTab(ByVal strUrl As String, Optional ByVal webView As EO.WebBrowser.WebView = Nothing, Optional ByVal selectNewTab As Boolean = True) As WebViewItem

        If selectNewTab Then
            If Not m_bo_InPrivate Then m_browserState.OpenPage()
        End If
        Dim newItem As WebViewItem = NewWebViewItem(webView)
        m_WebViewsHost.Items.Add(newItem)
        m_Pages.Add(newItem.Page)
        ' The URL is assigned only after the page is in both collections, so navigation starts on
        ' a page that is already hosted.
        newItem.Page.WebView.Url = strUrl
        If selectNewTab Then mainTabs.SelectedIndex = m_Pages.Count - 1
        Return newItem

    End Function

    ''' <summary>
    ''' Opens and selects the page the way AddTab does, then prepares a BookmarkUpdateTask for the
    ''' given bookmark id on the new page's web control.
    ''' </summary>
    Public Sub AddTabFromBookmark(ByVal url As String, ByVal id As Integer)

        If Not m_bo_InPrivate Then m_browserState.OpenPage()
        Dim newItem As WebViewItem = NewWebViewItem(Nothing)
        m_WebViewsHost.Items.Add(newItem)
        m_Pages.Add(newItem.Page)
        newItem.Page.WebView.Url = url
        mainTabs.SelectedIndex = m_Pages.Count - 1
        Dim updateTask As New BookmarkUpdateTask(id)
        updateTask.Prepare(newItem.Page.WebControl)

    End Sub

    ''' <summary>
    ''' A window has no handle before it is shown. In that case nothing is hooked and
    ''' m_windowHookAdded stays unset, so the call must be repeated later.
    ''' </summary>
    Private Sub AddWindowHook()

        Dim helper As New WindowInteropHelper(Me)
        If helper.Handle <> IntPtr.Zero Then
            HwndSource.FromHwnd(helper.Handle).AddHook(New HwndSourceHook(AddressOf HwndSourceHookHandler))
            m_windowHookAdded = True
        End If

    End Sub

    ''' <summary>
    ''' Blocks until the gate is set. It then saves unless a configuration is loading or the only
    ''' open page has an empty title. For example, one untitled tab gives a count of 1 and nothing
    ''' is saved, while two untitled tabs are saved because the page count is not 1.
    ''' </summary>
    Private Sub AutoSaveLogic()

        m_eventCanAutoSave.WaitOne()
        If m_CurPage IsNot Nothing Then
            Dim doSave As Boolean = True
            If m_isConfigLoading Then doSave = False
            If m_Pages.Count = 1 Then
                If m_Pages.Where(Function(listedPage As WebPage, index As Integer) listedPage.WebView.Title = "").Count() = 1 Then doSave = False
            End If
            If doSave Then
                If Not m_bo_InPrivate Then m_browserState.SaveDelayed()
            End If
        End If

    End Sub

    Private Sub AutoSave1(ByVal param As Object)

        If Not m_bo_InPrivate Then m_browserState.SaveDelayed()

    End Sub

    ''' <summary>
    ''' param must be an AutoSaveParams. CShort throws for window values outside -32768 to 32767,
    ''' and the empty Catch swallows that and any database error, so a failed auto save is silent.
    ''' </summary>
    Private Sub AutoSave2(ByVal param As Object)

        Dim saveParams As AutoSaveParams = CType(param, AutoSaveParams)
        Try
            Dim handler As New DBHandler()
            Dim autoSaveGroup As New SavedGroup(DateTime.Now, "Auto Save", CShort(saveParams.windowParams.top), CShort(saveParams.windowParams.left), CShort(saveParams.windowParams.width), CShort(saveParams.windowParams.height), saveParams.windowParams.windowState.ToString(), False)
            Dim saveError As Exception = Nothing
            Dim savedGroupId As Short = CShort(handler.AutoSaveConfig(autoSaveGroup, saveParams.tabs, saveError))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' WaitOne(10000) returns False on each ten-second timeout, so the loop repeats until
    ''' m_eventCloseWindow is signalled. An attempt to save is made only while m_freeze is True.
    ''' </summary>
    Private Sub AutoSaveThread()

        While Not m_eventCloseWindow.WaitOne(10000)
            If m_freeze Then AutoSaveLogic()
        End While

    End Sub

    ''' <summary>
    ''' Returns m_canAutoSave boxed as an Object; the hook handler keeps that field current.
    ''' </summary>
    Private Function CanAutoSave(Optional ByVal seconds As Integer = 10) As Object

        If m_canAutoSave Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub CanAutoSaveTimer(ByVal state As Object)

    End Sub

    ''' <summary>
    ''' param must be the WebView whose favicon changed. The thread waits on the same gate as auto
    ''' save, then passes the work to the UI thread.
    ''' </summary>
    Private Sub ChangeWebPageFavIconThread(ByVal param As Object)

        m_eventCanAutoSave.WaitOne()
        Me.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New ParameterizedThreadStart(AddressOf ChangeWebPageFavIconThread2), param)

    End Sub

    ''' <summary>
    ''' A view whose page is no longer in m_Pages is ignored. Otherwise the icon is stored in the
    ''' database when the page has a URL, and the tab icon is updated or cleared.
    ''' </summary>
    Private Sub ChangeWebPageFavIconThread2(ByVal param As Object)

        Dim view As EO.WebBrowser.WebView = CType(param, EO.WebBrowser.WebView)
        Dim foundPage As WebPage = GetPageByWebView(view)
        If foundPage IsNot Nothing Then
            If foundPage.WebView.Url.Length > 0 And foundPage.WebView.Url <> "" Then
                Dim favIconEntry As New FavIcon()
                favIconEntry.SaveToDatabase(foundPage.WebView, foundPage.WebControl.Domain)
            End If
            If foundPage.WebView.Favicon Is Nothing Then
                foundPage.ChangeFavIcon(Nothing)
            Else
                Dim iconImage As New System.Windows.Media.Imaging.BitmapImage()
                Using iconStream As New MemoryStream()
                    foundPage.WebView.Favicon.Save(iconStream, System.Drawing.Imaging.ImageFormat.Png)
                    ' Save leaves the stream at its end, so it is rewound before the bitmap reads
                    ' it.
                    iconStream.Seek(0, SeekOrigin.Begin)
                    iconImage.BeginInit()
                    iconImage.StreamSource = iconStream
                    ' OnLoad decodes the whole image during EndInit, so the stream can be disposed
                    ' at End Using without blanking the icon.
                    iconImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad
                    iconImage.EndInit()
                End Using
                foundPage.ChangeFavIcon(iconImage)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The check is case-sensitive and looks only at the very end of the string: "a.png" matches,
    ''' but "a.PNG" and "a.png?x=1" do not.
    ''' </summary>
    Private Function CheckUrlIsImage(ByVal url As String) As Boolean

        Dim isImage As Boolean = False
        If url.EndsWith(".jpg") Then
            isImage = True
        ElseIf url.EndsWith(".jpeg") Then
            isImage = True
        ElseIf url.EndsWith(".gif") Then
            isImage = True
        ElseIf url.EndsWith(".png") Then
            isImage = True
        ElseIf url.EndsWith(".bmp") Then
            isImage = True
        End If
        Return isImage

    End Function

    ''' <summary>
    ''' Does nothing when no engine has been created.
    ''' </summary>
    Private Sub CleanCurrentCacheDirectory()

        If m_EOEngine IsNot Nothing Then m_EOEngine.Stop(True)

    End Sub

    ''' <summary>
    ''' Stores the flag for the closing code, then closes the window as usual.
    ''' </summary>
    Public Overloads Sub Close(Optional ByVal closeStartupWindow As Boolean = True)

        m_closeStartupWindow = closeStartupWindow
        MyBase.Close()

    End Sub

    Private Sub CloseAllPages()

        ' Each page is detached before the collections are cleared, the last first: the browser state
        ' still counts the pages before it, so each closes at its own index. The host is cleared only
        ' if it exists.
        For Each openPage As WebPage In m_Pages.Reverse()
            DetachPageOnClose(openPage)
        Next
        m_Pages.Clear()
        If m_WebViewsHost IsNot Nothing Then m_WebViewsHost.Items.Clear()

    End Sub

    ''' <summary>
    ''' When there is no quotes page yet, an unselected tab with no URL is added and given the
    ''' current page's quote. Because it is last, mainTabs.Items.Count - 1 is its index; with two
    ''' tabs it becomes index 2. Otherwise the existing quotes page takes the new quote.
    ''' </summary>
    Private Sub CommonQuoteCopy(ByVal view As EO.WebBrowser.WebView) Implements IMyWindow.CommonQuoteCopy

        Dim quotesIndex As Integer = GetQuotesPageIndex()
        If quotesIndex = -1 Then
            Dim sourcePage As WebPage = m_CurPage
            Dim newItem As WebViewItem = AddTab("", Nothing, False)
            newItem.Page.PageQuote = sourcePage.m_ui.m_srcQuote
            newItem.Page.PageQuote.m_html = sourcePage.m_ui.m_srcQuote.m_html
            PasteQuote(m_Pages(mainTabs.Items.Count - 1))
        Else
            m_Pages(quotesIndex).PageQuote = m_CurPage.m_ui.m_srcQuote
            PasteQuote(m_Pages(quotesIndex))
        End If

    End Sub

    ''' <summary>
    ''' The thread is not marked as background, so it keeps the process alive until
    ''' m_eventCloseWindow is signalled. In private mode no thread is started.
    ''' </summary>
    Private Sub CreateAutoSaveThread()

        If Not m_bo_InPrivate Then
            m_threadAutoSave = New Thread(AddressOf AutoSaveThread)
            m_threadAutoSave.Priority = ThreadPriority.Lowest
            m_threadAutoSave.Start()
        End If

    End Sub

    ''' <summary>
    ''' The engine label is added only when a name is given; otherwise About shows an empty or null
    ''' string.
    ''' </summary>
    Private Sub DemoAbout(ByVal browserAppName As String)

        If Not String.IsNullOrEmpty(browserAppName) Then browserAppName = "Browser Engine: " & browserAppName
        About.Show(Me, browserAppName)

    End Sub

    Private Sub EnableTabNoImageMenuItem(ByVal tab As WebViewItem, ByVal value As Boolean)

        EnableTabContextMenuItem(tab, "contextMenuNoImages", m_useImages)

    End Sub

    ''' <summary>
    ''' Checks or unchecks the first context menu item with the given name. A tab without a menu, or
    ''' with no matching item, is left alone. For Each casts every entry to EO.Wpf.MenuItem, so each
    ''' entry must be one.
    ''' </summary>
    Private Sub EnableTabContextMenuItem(ByVal tab As WebViewItem, ByVal itemName As String, ByVal value As Boolean)

        If tab.ContextMenu IsNot Nothing Then
            For Each contextItem As EO.Wpf.MenuItem In tab.ContextMenu.Items
                If contextItem.Name = itemName Then
                    contextItem.IsChecked = value
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies the other window's quote source into the current page before quoting, so DoQuote
    ''' works on that text.
    ''' </summary>
    Private Sub ExternalWindowQuoteHandler(ByVal sourceUi As UI, ByVal view As EO.WebBrowser.WebView)

        m_CurPage.m_ui.m_srcQuote = sourceUi.m_srcQuote
        DoQuote(view)

    End Sub

    Public Sub ExternalWindowNewPageHandler(ByVal url As String)

        AddTab(url, Nothing, True)

    End Sub

    Public Sub ExternalWindowReferenceHandler(ByVal selectedString As String)

        ShowReferencesWindow(selectedString)

    End Sub

    ''' <summary>
    ''' m_CurPage must be set before this is called; the same applies to GetWebControl.
    ''' </summary>
    Public Function GetWebView() As EO.WebBrowser.WebView Implements IMyWindow.GetWebView

        Return m_CurPage.WebView

    End Function

    Public Function GetWebControl() As WebControlEx Implements IMyWindow.GetWebControl

        Return m_CurPage.WebControl

    End Function

    ''' <summary>
    ''' A page counts as the quotes page only when it has quoted HTML and its title is exactly
    ''' "Quotes". The first such page wins, and -1 means there is none.
    ''' </summary>
    Public Function GetQuotesPageIndex() As Integer

        Dim quotesIndex As Integer = -1
        For index As Integer = 0 To m_Pages.Count - 1
            If m_Pages(index).PageQuote.m_totalHtmlBody <> "" Then
                If m_Pages(index).Title = "Quotes" Then
                    quotesIndex = index
                    Exit For
                End If
            End If
        Next
        Return quotesIndex

    End Function

    ''' <summary>
    ''' Queries the board through WMI. An object whose SerialNumber is null makes ToString throw;
    ''' this is caught and the next object is tried. The result is "" when none has a value.
    ''' </summary>
    Private Function GetMotherboardSerial() As String

        Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
        Dim serial As String = ""
        For Each boardObject As ManagementObject In searcher.Get()
            Try
                serial = boardObject.GetPropertyValue("SerialNumber").ToString()
                Exit For
            Catch ex As Exception
            End Try
        Next
        Return serial

    End Function

    ''' <summary>
    ''' Same pattern as GetMotherboardSerial, reading ProcessorId from each processor object.
    ''' </summary>
    Public Function GetCPUSerial() As String

        Dim searcher As New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
        Dim serial As String = ""
        For Each processorObject As ManagementObject In searcher.Get()
            Try
                serial = processorObject.GetPropertyValue("ProcessorId").ToString()
                Exit For
            Catch ex As Exception
            End Try
        Next
        Return serial

    End Function

    ''' <summary>
    ''' The loop does not stop at a match, so if a view appears twice the last index is returned; -1
    ''' means not found.
    ''' </summary>
    Private Function GetPageIndexByWebView(ByVal view As EO.WebBrowser.WebView) As Integer

        Dim pageIndex As Integer = -1
        For index As Integer = 0 To m_Pages.Count - 1
            If m_Pages(index).WebView.Equals(view) Then pageIndex = index
        Next
        Return pageIndex

    End Function

    ''' <summary>
    ''' Like GetPageIndexByWebView: the last match wins, and Nothing is returned when no page holds
    ''' the view.
    ''' </summary>
    Private Function GetPageByWebView(ByVal view As EO.WebBrowser.WebView) As WebPage

        Dim foundPage As WebPage = Nothing
        For index As Integer = 0 To m_Pages.Count - 1
            If m_Pages(index).WebView.Equals(view) Then foundPage = m_Pages(index)
        Next
        Return foundPage

    End Function

    ''' <summary>
    ''' Tabs are numbered from 1 in tab order, over a snapshot so later changes to m_Pages do not
    ''' affect the loop. Zoom is stored as a percentage, so 1.25 becomes 125. Pages that are not
    ''' ready save a scroll offset of 0,0. CShort throws when an offset is above 32767.
    ''' </summary>
    Public Function GetTabs() As Collection(Of SavedTab)

        Dim tabs As New Collection(Of SavedTab)()
        Dim tabNumber As Integer = 0
        For Each listedPage As WebPage In m_Pages.ToList()
            tabNumber += 1
            Dim offset As New System.Drawing.Point(0, 0)
            If listedPage.WebView.IsReady Then offset = listedPage.WebView.GetScrollOffset()
            tabs.Add(New SavedTab(tabNumber, listedPage.WebView.Url.ToString(), CDec(listedPage.WebView.ZoomFactor * 100), CShort(offset.X), CShort(offset.Y)))
        Next
        Return tabs

    End Function

    ''' <summary>
    ''' Toggles a dock item: it is opened when absent and closed when present.
    ''' </summary>
    Private Sub HandleDockItem(ByVal dockItemName As String)

        Dim existingItem As EO.Wpf.DockItem = m_DockContainer.GetItemById(dockItemName)
        If existingItem Is Nothing Then
            m_DockContainer.ActivateItem(dockItemName)
        Else
            existingItem.Close()
        End If

    End Sub

    Public Sub HideHypertouchWindow()

        HideHypertouchWindowNew()

    End Sub

    ''' <summary>
    ''' Removes the second split view. It restores the saved zoom only on pages still at exactly
    ''' 0.8, then clears every page's saved zoom. A page saved at 1.5 and still at 0.8 returns to
    ''' 1.5; a page the user rezoomed to 1.0 stays at 1.0.
    ''' </summary>
    Private Sub HideHypertouchWindowNew()

        m_mainSplitView.View2 = Nothing
        For Each openPage As WebPage In m_Pages
            If openPage.WebView.ZoomFactor = 0.8F Then
                If openPage.m_preservedZoom <> 0 Then openPage.WebView.ZoomFactor = openPage.m_preservedZoom
            End If
            openPage.m_preservedZoom = 0
        Next

    End Sub

    Private Sub HideHypertouchWindowOld()

    End Sub

    ''' <summary>
    ''' Codes 534 and 3 switch both m_canAutoSave and the gate, while 532 and 5 switch only the
    ''' gate. The two codes that set the gate also refresh the stored window parameters. handled is
    ''' never set, so every message continues to normal processing.
    ''' </summary>
    Private Function HwndSourceHookHandler(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean) As IntPtr

        Select Case msg
            Case 534
                m_canAutoSave = False
                m_eventCanAutoSave.Reset()
            Case 3
                m_canAutoSave = True
                m_eventCanAutoSave.Set()
                UpdateWindowParams()
            Case 532
                m_eventCanAutoSave.Reset()
            Case 5
                m_eventCanAutoSave.Set()
                UpdateWindowParams()
        End Select
        Return IntPtr.Zero

    End Function

    ''' <summary>
    ''' Nothing happens when the last saved group is being loaded. m_FileName must not be Nothing,
    ''' and a non-empty value opens as a single tab at 100% zoom and is then cleared.
    ''' </summary>
    Public Sub ImportFromFile()

        If Not m_LoadLastSavedGroup Then
            ' The path is captured first because ImportFromGALNENEXFile clears m_ImportFile. Without
            ' this copy, the later delete would see an empty path.
            Dim importedFile As String = m_ImportFile
            ImportFromGALNENEXFile()
            If m_FileName.Length > 0 Then
                Dim tabs As New Collection(Of SavedTab)()
                tabs.Add(New SavedTab(0, m_FileName, 100, 0, 0))
                LoadTabs(tabs, True)
                m_FileName = ""
                ' File.Delete raises no error when the file is already gone.
                If CBool(m_deleteGALNENEXFileAfterImport) AndAlso importedFile.Length > 0 Then File.Delete(importedFile)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the imported group and tabs into this window, then clears m_ImportFile so a second
    ''' call does nothing.
    ''' </summary>
    Private Sub ImportFromGALNENEXFile()

        If m_ImportFile.Length > 0 Then
            Dim importConfig As New Configuration()
            importConfig.BrowserWindow = Me
            importConfig.ImportFromFile(m_ImportFile)
            Dim importedGroup As SavedGroup = importConfig.ImportedSavedGroup
            Dim importedTabs As Collection(Of SavedTab) = importConfig.ImportedSavedTabList
            LoadConfig(importedGroup, importedTabs, False)
            m_ImportFile = ""
        End If

    End Sub

    Private Sub InitWindow()

        '20170625 - This was firing too early (split seconds after ShowDialog() and prior to Activate(). As a result the Initialisation was superfluous because it's handled once Activate() fires.
        'so, split the activate call into a seperate sub dispatched to background
        'Called to activate window. Need this as Activate fires three times, so prevent it from firing first 2 times

        Me.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New ThreadStart(AddressOf InitWindow3))

    End Sub

End Class
