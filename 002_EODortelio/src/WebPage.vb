Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices

Public Class WebPage : Inherits DependencyObject
    Private m_webControl As WebControlEx
    Private m_messages As New ObservableCollection(Of String)
    Public m_export As ExportManager
    Public bInitialScrollPositionWasSet As Boolean
    Public m_inputFields As InputFields = Nothing
    Private m_prevPageLoadTime As DateTime = DateTime.MinValue
    Private m_quote As New Quote
    Public m_attached As Boolean = False
    Private m_sampleHandler As SampleHandler
    Public m_useImages As Integer = 0
    Public m_ui As UI = Nothing
    Private m_mainWindow As MainWindow
    Public m_preservedZoom As Double = 0
    Public m_certificateType As CertificateType = CertificateType.NoneOrValid
    Public m_badSSLCertificatePageURL As String = ""
    Private m_isShortcutsPage As Boolean = False
    Private m_savedHistoryOfShortcutPages As New List(Of LocalHistory)
    ''' <summary>
    ''' A value of -1 means no history yet. AddPageHistoryIfNeed keeps this in the range -1 to Count
    ''' - 1.
    ''' </summary>
    Private m_indexOfVisitedPage As Integer = -1
    Private m_searchQuery As String = ""
    Public m_needToLoadShortcutPage As Boolean = False
    Private Declare Function LockWindowUpdate Lib "user32" ( _
                         ByVal hwndLock As Long) As Long

    ''' <summary>
    ''' The keys stay private, so only this class can set Title and Favicon. The public read-only
    ''' properties expose the values for binding.
    ''' </summary>
    Private Shared TitlePropertyKey As DependencyPropertyKey = _
       DependencyProperty.RegisterReadOnly( _
       "Title", _
       GetType(String), _
       GetType(WebPage), _
       New FrameworkPropertyMetadata() _
    )

    Public Shared TitleProperty As DependencyProperty = TitlePropertyKey.DependencyProperty

    Private Shared ReadOnly FaviconPropertyKey As DependencyPropertyKey = _
       DependencyProperty.RegisterReadOnly( _
       "Favicon",
       GetType(BitmapSource), _
       GetType(WebPage), _
       New FrameworkPropertyMetadata() _
    )

    Public Shared ReadOnly FaviconProperty As DependencyProperty = FaviconPropertyKey.DependencyProperty

    ''' <summary>
    ''' Unlike Title and Favicon, FontWeight can be set from outside.
    ''' </summary>
    Public Shared FontWeightProperty As DependencyProperty = _
        DependencyProperty.Register("FontWeight", _
        GetType(FontWeight), _
        GetType([WebPage]), _
        New FrameworkPropertyMetadata() _
    )

    Public Sub New(ByVal mainWindow As MainWindow, ByVal webView As EO.WebBrowser.WebView)
        MyBase.New()
        m_mainWindow = mainWindow
        m_sampleHandler = New SampleHandler(m_mainWindow)
        m_webControl = New WebControlEx
        ' A WebView supplied by the caller is wrapped as given. Otherwise a new one is created.
        If webView Is Nothing Then
            webView = New EO.WebBrowser.WebView
        End If
        m_webControl.WebView = webView
        m_webControl.Margin = New Thickness(-5, 0, -5, -2)
        m_export = New ExportManager(mainWindow, m_webControl)
        m_inputFields = New InputFields(m_webControl, m_webControl.WebView, mainWindow)
        m_ui = New UI(m_export, mainWindow, mainWindow, m_webControl.WebView, Me.Dispatcher)
        AddHandler webView.TitleChanged, AddressOf m_WebView_TitleChanged
        AddHandler webView.ConsoleMessage, AddressOf m_WebView_ConsoleMessage
        AddHandler webView.CertificateError, AddressOf m_WebView_CertificateErrorHandler
        AddHandler webView.StatusMessageChanged, AddressOf m_WebView_StatusChanged
        AddHandler webView.KeyDown, AddressOf KeyMsgEventHandler
        AddHandler webView.MouseEnter, AddressOf MouseEnterHandler
        AddHandler webView.MouseClick, AddressOf m_WebView_MouseEventHandler
        ' The page is set on the handler before registration, so requests served through it can
        ' already reach this page.
        m_sampleHandler.m_page = Me
        webView.RegisterResourceHandler(m_sampleHandler)
    End Sub

    Public Sub Close()
        ' Removes exactly the handlers attached in the constructor, so the WebView stops calling
        ' into this page, then saves the input fields.
        RemoveHandler WebView.TitleChanged, AddressOf m_WebView_TitleChanged
        RemoveHandler WebView.ConsoleMessage, AddressOf m_WebView_ConsoleMessage
        RemoveHandler WebView.CertificateError, AddressOf m_WebView_CertificateErrorHandler
        RemoveHandler WebView.StatusMessageChanged, AddressOf m_WebView_StatusChanged
        RemoveHandler WebView.KeyDown, AddressOf KeyMsgEventHandler
        RemoveHandler WebView.MouseEnter, AddressOf MouseEnterHandler
        RemoveHandler WebView.MouseClick, AddressOf m_WebView_MouseEventHandler
        m_inputFields.Save()
    End Sub

    Public Sub GoBack()
        ' The index moves back only from 1 or more. At 0 or -1 the browser still goes back, but
        ' the local history keeps its position.
        If m_indexOfVisitedPage > 0 Then
            m_indexOfVisitedPage -= 1
            ' When the target entry is a shortcut page, its saved query is restored and a reload
            ' of the start page is requested. SetSearchQuery can then refill the search box after
            ' the navigation.
            If m_savedHistoryOfShortcutPages.Item(m_indexOfVisitedPage).m_isShortcutPage Then
                m_searchQuery = m_savedHistoryOfShortcutPages.Item(m_indexOfVisitedPage).m_searchQuery
                m_needToLoadShortcutPage = True
                m_webControl.WebView.GoBack()
            Else
                m_webControl.WebView.GoBack()
            End If
        Else
            m_webControl.WebView.GoBack()
        End If
    End Sub

    Public Sub GoForward()
        ' Moves forward one entry, when there is one, before the browser navigates, so the index
        ' tracks the browser's position.
        If m_indexOfVisitedPage < m_savedHistoryOfShortcutPages.Count - 1 Then
            m_indexOfVisitedPage += 1
        End If
        m_webControl.WebView.GoForward()
    End Sub

    Public ReadOnly Property IsShortcutsPage() As Boolean
        Get
            Return m_isShortcutsPage
        End Get
    End Property

    'this function is a special handler for a mouse click event. 
    'Just when a user clicks on a page the focus is taken by a web browser.
    'If references list window doesn't have focus, it doesn't react.
    'In case our references list is used, we will minimize it each time web browser is clicked
    'We suppose that we need to minimize references list is it is not pinned
    Private Sub m_WebView_MouseEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        If Not IsNothing(m_mainWindow.m_referencesWindow) Then
            ' IsChecked is nullable. An unset pin state compares to Nothing, so the window is not
            ' minimized.
            If m_mainWindow.m_referencesWindow.chkPin.IsChecked = Not True Then
                m_mainWindow.m_referencesWindow.WindowState = WindowState.Minimized
            End If
        End If
    End Sub

    'process certificate error event
    Private Sub m_WebView_CertificateErrorHandler(ByVal sender As Object, ByVal e As EO.WebBrowser.CertificateErrorEventArgs)
        If WebViewTool.CertificateErrorHandler(m_mainWindow, sender, e) Then m_badSSLCertificatePageURL = e.Url
    End Sub

    'hangle a status changed event
    Private Sub m_WebView_StatusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Check if hyper touch window is absent, don't do anything
        If m_mainWindow.m_boHyperTouchIsVisible = False Then
            Exit Sub
        End If

        'Get a URL from the web browser's status line
        Dim url As String = sender.StatusMessage

        ' A blank status line is ignored. Otherwise the URL is forwarded only in active mode, and
        ' focus goes back to the browser.
        If url.Trim = "" Then
            Exit Sub
        End If

        'If Hyper touch is visible, sets its URL
        If m_mainWindow.m_boHyperTouchIsVisible = True Then
            If m_mainWindow.m_hyperTouchWindow.ActiveMode = True Then
                m_mainWindow.m_hyperTouchWindow.URL = url
            End If
        End If

        'Sets the focus to the web browser
        sender.SetFocus()
    End Sub

    'this function is a special handler for a change title event
    Private Sub m_WebView_TitleChanged(ByVal webWiew As Object, ByVal e As EventArgs)
        'Update the title of this web page, so that the tab page can update the title text.
        If PageQuote.m_totalHtmlBody = "" Then
            Title = webWiew.Title
        End If
        RelayoutTabHeaders()
    End Sub

    'add a message to the console
    Private Sub m_WebView_ConsoleMessage(ByVal sender As Object, ByVal e As EO.WebBrowser.ConsoleMessageEventArgs)
        Dim message As String = String.Format("{0} line# {1}:{2}", e.Source, e.LineNumber, e.Message)
        m_messages.Add(message)
    End Sub

    'handle mouse entered event
    Private Sub MouseEnterHandler(ByVal webWiew As Object, ByVal e As EventArgs)
        'When mouse enters inside the broser, set the focus to the
        'browser control so that you can scroll the page using keyboard
        'immediately without having to click on it.
        If IsWindowAtForeground(m_mainWindow) Then
            If webWiew IsNot Nothing Then
                webWiew.SetFocus()
            End If
        End If
    End Sub

    'handle key down event
    Private Sub KeyMsgEventHandler(ByVal sender As Object, ByVal e As EO.WebBrowser.WndMsgEventArgs)
        'If ESC key is pressed, toggle the active mode of Hypertouch
        If e.Message = 256 Then
            If e.WParam = CType(27, System.IntPtr) Then
                If m_mainWindow.m_boHyperTouchIsVisible = True Then
                    m_mainWindow.m_hyperTouchWindow.ActiveMode = Not m_mainWindow.m_hyperTouchWindow.ActiveMode
                End If
            End If
        End If
    End Sub

    'Force the tab strip panel of the main tabs to re-arrange its headers
    Private Sub RelayoutTabHeaders()
        If Not IsNothing(m_mainWindow) Then
            If m_mainWindow.mainTabs IsNot Nothing Then
                Dim header As UIElement = m_mainWindow.mainTabs.HeaderElement
                If Not IsNothing(header) Then
                    Dim tabStripPanel As EO.Wpf.Primitives.TabStripPanel = GetTabStripPanel(header)
                    If Not IsNothing(tabStripPanel) Then
                        ' Forces a new measure pass, so header widths follow the changed title.
                        tabStripPanel.InvalidateMeasure()
                    End If
                End If
            End If
        End If
    End Sub

    'get a page quote
    Public Property PageQuote() As Quote
        Get
            Return m_quote
        End Get
        Set(ByVal value As Quote)
            m_quote.m_html = value.m_html
            m_quote.m_text = value.m_text
            m_quote.m_date = value.m_date
            m_quote.m_source = value.m_source
            m_quote.m_domain = value.m_domain
            m_quote.m_isMagicCopyMode = value.m_isMagicCopyMode
            m_quote.m_isVisibleMode = value.m_isVisibleMode
        End Set
    End Property

    'add page history if need
    Public Sub AddPageHistoryIfNeed(ByVal isShortcutPage As Boolean, ByVal newUrl As String)
        ' Keeps a back/forward list of visited URLs for the shortcut start page, with
        ' m_indexOfVisitedPage pointing at the current entry. If the index sits before the last
        ' entry and the URL differs, the forward entries are dropped before the new one is added.
        ' Example: entries [A, B, C] with index 0 and a new URL D remove two entries (3 - 0 - 1),
        ' leaving [A]. Then D is appended, giving [A, D] with index 1.
        Dim isNewPage As Boolean = False
        'Check if it is a new shortcut page
        If m_indexOfVisitedPage >= 0 Then
            If m_indexOfVisitedPage < m_savedHistoryOfShortcutPages.Count - 1 Then
                If m_savedHistoryOfShortcutPages.Item(m_indexOfVisitedPage).m_url <> newUrl Then
                    m_savedHistoryOfShortcutPages.RemoveRange(m_indexOfVisitedPage + 1, m_savedHistoryOfShortcutPages.Count - m_indexOfVisitedPage - 1)
                    isNewPage = True
                End If
            End If
        End If

        ' Appending happens only when the index is on the last entry. An empty list (index -1)
        ' always gets its first entry. Otherwise a URL equal to the current entry's URL adds
        ' nothing, so reloading a page does not duplicate it.
        If m_indexOfVisitedPage = m_savedHistoryOfShortcutPages.Count - 1 Then
            If m_indexOfVisitedPage = -1 Then
                isNewPage = True
            Else
                If m_savedHistoryOfShortcutPages.Item(m_indexOfVisitedPage).m_url <> newUrl Then
                    isNewPage = True
                End If
            End If
        End If

        If isNewPage Then
            Dim searchParam As New LocalHistory
            searchParam.m_isShortcutPage = isShortcutPage
            searchParam.m_searchQuery = ""
            searchParam.m_url = newUrl
            m_savedHistoryOfShortcutPages.Add(searchParam)
            m_indexOfVisitedPage += 1
        End If
    End Sub

    'get tab strip panel
    Private Function GetTabStripPanel(ByVal obj As DependencyObject) As EO.Wpf.Primitives.TabStripPanel
        ' Depth-first search of the visual tree. Returns the first TabStripPanel found, or Nothing
        ' when there is none.
        If TypeOf obj Is EO.Wpf.Primitives.TabStripPanel Then
            Return TryCast(obj, EO.Wpf.Primitives.TabStripPanel)
        End If

        Dim count As Integer = VisualTreeHelper.GetChildrenCount(obj)
        For i As Integer = 0 To count - 1
            Dim child As DependencyObject = VisualTreeHelper.GetChild(obj, i)
            Dim result As EO.Wpf.Primitives.TabStripPanel = GetTabStripPanel(child)
            If Not IsNothing(result) Then
                Return result
            End If
        Next
        Return Nothing
    End Function

    'get a web controll
    Public ReadOnly Property WebControl() As WebControlEx
        Get
            Return m_webControl
        End Get
    End Property

    'get a web view
    Public ReadOnly Property WebView() As EO.WebBrowser.WebView
        Get
            Return m_webControl.WebView
        End Get
    End Property

    Public ReadOnly Property Messages() As ObservableCollection(Of String)
        Get
            Return m_messages
        End Get
    End Property

    'get a tab title
    Public Property Title() As String
        Get
            Return DirectCast(GetValue(WebPage.TitleProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TitlePropertyKey, value)
        End Set
    End Property

    'get a favicon
    Public Property Favicon() As BitmapSource
        Get
            Return DirectCast(GetValue(WebPage.FaviconProperty), BitmapSource)
        End Get
        Private Set(ByVal value As BitmapSource)
            SetValue(WebPage.FaviconPropertyKey, value)
        End Set
    End Property

    'get a web page font weight
    Public Property FontWeight() As FontWeight
        Get
            Return DirectCast(GetValue(FontWeightProperty), FontWeight)
        End Get
        Set(ByVal value As FontWeight)
            SetValue(FontWeightProperty, value)
        End Set
    End Property

    'get a domain name
    Public ReadOnly Property Domain() As String
        Get
            Return m_webControl.Domain
        End Get
    End Property

    'attach an event handler
    Public Sub AttachEvents()
        'value changed
        Dim s As String = ""
        ' Each extInvoke name matches a public EmptyPageWithLinks_* handler below. The argument
        ' arrays fix the indexes the handlers read: the search text is index 1 and the key code is
        ' index 2. The script expects txtSearch and all six buttons to exist on the page.
        s += "var ctrl = document.getElementById('txtSearch');" + vbCrLf
        s += "ctrl.oninput = function(){" + vbCrLf
        s += "     var rect = this.getBoundingClientRect();" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_oninput"", " + vbCrLf
        s += "     [this.id, this.value, rect.left, rect.top, rect.right, rect.bottom]);" + vbCrLf
        s += "};" + vbCrLf
        s += "ctrl.onkeydown = function(){" + vbCrLf
        s += "     {" + vbCrLf
        s += "         eoWebBrowser.extInvoke(""EmptyPageWithLinks_onkeydown"", " + vbCrLf
        s += "         [this.id, this.value, event.keyCode]);" + vbCrLf
        s += "     }" + vbCrLf
        s += "};" + vbCrLf
        s += "var ctrl = document.getElementById('btnG');" + vbCrLf
        s += "ctrl.onclick = function(){" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_onBtnG"", " + vbCrLf
        s += "     [this.id, txtSearch.value]);" + vbCrLf
        s += "};" + vbCrLf
        s += "var ctrl = document.getElementById('btnB');" + vbCrLf
        s += "ctrl.onclick = function(){" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_onBtnB"", " + vbCrLf
        s += "     [this.id, txtSearch.value]);" + vbCrLf
        s += "};" + vbCrLf
        s += "var ctrl = document.getElementById('btnA');" + vbCrLf
        s += "ctrl.onclick = function(){" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_onBtnA"", " + vbCrLf
        s += "     [this.id, txtSearch.value]);" + vbCrLf
        s += "};" + vbCrLf
        s += "var ctrl = document.getElementById('btnE');" + vbCrLf
        s += "ctrl.onclick = function(){" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_onBtnE"", " + vbCrLf
        s += "     [this.id, txtSearch.value]);" + vbCrLf
        s += "};" + vbCrLf
        s += "var ctrl = document.getElementById('btnW');" + vbCrLf
        s += "ctrl.onclick = function(){" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_onBtnW"", " + vbCrLf
        s += "     [this.id, txtSearch.value]);" + vbCrLf
        s += "};" + vbCrLf
        s += "var ctrl = document.getElementById('btnY');" + vbCrLf
        s += "ctrl.onclick = function(){" + vbCrLf
        s += "     eoWebBrowser.extInvoke(""EmptyPageWithLinks_onBtnY"", " + vbCrLf
        s += "     [this.id, txtSearch.value]);" + vbCrLf
        s += "};" + vbCrLf
        WebView.QueueScriptCall(s)
    End Sub

    'change FavIcon for a page
    Public Sub ChangeFavIcon(ByVal bitmapImage As BitmapImage)
        ' Public route to the Favicon, whose setter is private.
        Favicon = bitmapImage
    End Sub

    'display a file name with quotes if required
    Private Sub DisplayQuoteFileNameIfRequired()
        If m_quote.m_isMagicCopyMode = True Then
            If OptionsForQuotesInsertionWindow.g_bo_ShowFileNameAfterPasteToFile = True Then
                Dim s As String = "Quotes have been saved to " + m_quote.HtmlFilePath
                MessageBox.Show(s, App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End If
    End Sub

    'this function is an event handler responsible for actions that makes when characters are typed in a search box
    Public Sub EmptyPageWithLinks_oninput(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim str As String = e.FunctionName
    End Sub

    'this function is an event handler responsible for actions that makes when a key is pressed in a search box
    Public Sub EmptyPageWithLinks_onkeydown(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim keyCode As Object = e.Arguments(2)
        ' 13 is the Enter key. An empty query starts no search.
        If keyCode = 13 Then
            Dim strSearchQuery As String = e.Arguments(1).ToString
            Dim strTemp As String = ""
            If strSearchQuery.Length > 0 Then
                SearchInSearchSystem(GlobalVariables.g_s_SearchEngineQueryString, strSearchQuery)
            End If
        End If
    End Sub

    'perform an Amazon search when an Amazon button was clicked
    Public Sub EmptyPageWithLinks_onBtnA(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim strSearchQuery As String = e.Arguments(1)
        SearchInSearchSystem(GlobalVariables.g_searchInAmazon, strSearchQuery)
    End Sub

    'perform Bing search when a Bing button was clicked
    Public Sub EmptyPageWithLinks_onBtnB(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim strSearchQuery As String = e.Arguments(1)
        SearchInSearchSystem(GlobalVariables.g_searchInBing, strSearchQuery)
    End Sub

    'perform an eBay search when an eBay button was clicked
    Public Sub EmptyPageWithLinks_onBtnE(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim strSearchQuery As String = e.Arguments(1)
        SearchInSearchSystem(GlobalVariables.g_searchIneBay, strSearchQuery)
    End Sub

    'perform Google search when Google button was clicked
    Public Sub EmptyPageWithLinks_onBtnG(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim strSearchQuery As String = e.Arguments(1)
        SearchInSearchSystem(GlobalVariables.g_searchInGoogle, strSearchQuery)
    End Sub

    'perform Wikipedia search when Wikipedia button was clicked
    Public Sub EmptyPageWithLinks_onBtnW(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim strSearchQuery As String = e.Arguments(1)
        SearchInSearchSystem(GlobalVariables.g_searchInWikipedia, strSearchQuery)
    End Sub

    'perform YouTube search when YouTube button was clicked
    Public Sub EmptyPageWithLinks_onBtnY(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim strSearchQuery As String = e.Arguments(1)
        SearchInSearchSystem(GlobalVariables.g_searchInYouTube, strSearchQuery)
    End Sub

    'empty page submitted
    Public Sub EmptyPageWithLinks_onsubmit(ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        Dim str As String = e.FunctionName
    End Sub

    'check if it is necessary to display quotes file name
    Public Shared Function IsNeedToDisplayQuotesFile(ByVal isMagicCopyMode As Boolean) As Boolean
        ' Outside magic copy mode this always returns True. In magic copy mode the option decides.
        Dim bIsNeedToDisplayQuotes As Boolean = True
        If isMagicCopyMode = True Then
            bIsNeedToDisplayQuotes = OptionsForQuotesInsertionWindow.g_bo_chkDisplayFileWithQuotes
        End If
        Return bIsNeedToDisplayQuotes
    End Function

    'check if it is necessary to save quotes to files
    Private Function IsNeedToSaveToFiles(ByVal isMagicCopyMode As Boolean) As Boolean
        ' Outside magic copy mode the quotes are always saved to files. In magic copy mode the
        ' user is asked only when the option is set. Only a No answer skips the save.
        Dim bIsNeedToSaveToFiles As Boolean = True
        If isMagicCopyMode = True Then
            If OptionsForQuotesInsertionWindow.g_bo_AskBeforeCopyingOfTheQuoteToFile = True Then
                If MessageBox.Show("Do you want to save quotes to files?",
                        App.Name, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                    bIsNeedToSaveToFiles = False
                End If
            End If
        End If
        Return bIsNeedToSaveToFiles
    End Function

    'high light default search engine
    Public Sub HighLightDefaultSearchButton()
        ' The button id is "btn" plus the first engine name. For example, "G" gives btnG. The name
        ' list must hold at least one entry. The script skips the styling when no button has that
        ' id.
        Dim strSearchEngine As String = GlobalVariables.g_s_SearchEngineName.Chars(0)
        Dim js As String = ""
        js += "var ctrl = document.getElementById(""btn" & strSearchEngine + """);" + vbCrLf
        js += "if (ctrl != null)" & vbCrLf
        js += "     ctrl.style = ""background:-webkit-linear-gradient(left, lightblue, yellow);"";" + vbCrLf
        m_webControl.WebView.QueueScriptCall(js)
    End Sub

    'load an empty page
    Public Sub LoadEmptyPage()
        ' Both start-page methods clear the pending reload request so it is not acted on again.
        m_needToLoadShortcutPage = False
        m_isShortcutsPage = True
        EmptyPageWithLinks.GetInstance.LoadEmptyPage(WebView)
    End Sub

    'mark current page as a not shortcut page
    Public Sub MarkAsNonShortcutPage()
        m_isShortcutsPage = False
        m_needToLoadShortcutPage = False
    End Sub

    'remember a search query
    Private Sub RememberSearchQuery(ByVal query As String)
        ' Writes into the current history entry, so AddPageHistoryIfNeed must have run first. With
        ' an index of -1 this call throws.
        m_savedHistoryOfShortcutPages.Item(m_indexOfVisitedPage).m_searchQuery = query
    End Sub

    'set a search query
    Public Sub SetSearchQuery()
        ' Backslashes are escaped first so the quote, CR and LF escapes added afterwards are not
        ' doubled. This lets the query sit inside a JavaScript double-quoted string. Example: a"b
        ' becomes a\"b.
        Dim query As String = If(m_searchQuery, "").Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n")
        Dim js As String = ""
        js += "var ctrl = document.getElementById(""txtSearch"");" + vbCrLf
        js += "if (ctrl != null)" + vbCrLf
        js += "     ctrl.value = """ + query + """;" + vbCrLf
        m_webControl.WebView.QueueScriptCall(js)
        ' The query is cleared so it is applied only once, after the page it belongs to is shown.
        m_searchQuery = ""
    End Sub

    'insert a quote to a page
    Public Function QuotePaste(ByVal webView As EO.WebBrowser.WebView,
                               ByVal isMagicCopyMode As Boolean) As Boolean
        Dim bDidPasteForThisPage As Boolean = False
        ' Returns True only when a quote with HTML content was pasted.
        If m_quote Is Nothing Then m_quote = New Quote
        If m_quote.m_html <> "" Then
            PasteQuoteWithNoPage(m_quote.m_isMagicCopyMode)
            bDidPasteForThisPage = True
        End If
        Return bDidPasteForThisPage
    End Function

    'insert a quote to a page pushing on a Paste button
    Public Sub PasteQuoteWithNoPage(ByVal isMagicCopyMode As Boolean)
        ' Image paths are made absolute before the HTML is appended to the running body. Each
        ' quote is followed by a <P> separator.
        Quote.ChangeImagesPathsFromRelativeToAbsolute(m_quote.m_html, m_quote.m_domain)
        m_quote.m_totalHtmlBody = m_quote.m_totalHtmlBody & m_quote.GetHTMLQuote() & "<P>"
        m_quote.m_totalText = m_quote.m_totalText & m_quote.GetTextQuote()
        PlaySoundComplete()
        If IsNeedToSaveToFiles(isMagicCopyMode) = True Then
            m_quote.SaveQuotesToFiles(False)
            DisplayQuoteFileNameIfRequired()
        End If
        ' The database copy is saved even when the user declines saving to files.
        m_quote.SaveQuoteToDB()
    End Sub

    'play a complete sound
    Private Sub PlaySoundComplete()
        ' The custom feedback sound is used only in magic copy mode and only when its file name is
        ' non-empty.
        Dim s As String = "There.wav"
        If m_quote.m_isMagicCopyMode = True Then
            If OptionsForQuotesInsertionWindow.g_s_Quotes_Feedback_FileName <> "" Then
                s = OptionsForQuotesInsertionWindow.g_s_Quotes_Feedback_FileName
            End If
        End If
        PlaySound(s)
    End Sub

    'Perform a search using a standard search system
    Private Sub SearchInSearchSystem(ByVal searchEngine As String, ByVal query As String)
        ' The page stops counting as a shortcut page before the search URL loads. The query is
        ' appended trimmed, but it is remembered and sent as it was typed.
        m_isShortcutsPage = False
        WebView.LoadUrl(searchEngine + Uri.EscapeDataString(query.Trim))
        RememberSearchQuery(query)
        WebViewTool.SendSearchRequest(query)
    End Sub

End Class

Public Class LocalHistory
    Public m_isShortcutPage As Boolean
    Public m_searchQuery As String
    Public m_url As String

    ''' <summary>
    ''' Empty strings rather than Nothing keep URL comparisons and query restores working on fresh
    ''' entries.
    ''' </summary>
    Public Sub New()
        m_isShortcutPage = False
        m_searchQuery = ""
        m_url = ""
    End Sub
End Class

'this class is responsible for simplifying work with some Win32 functions
Public Class Win32API
    Public Declare Auto Function MessageBox Lib "user32.dll" Alias "MessageBox" (
        ByVal hWnd As Integer,
        ByVal txt As String,
        ByVal caption As String,
        ByVal Type As Integer) As Integer
    Public Declare Auto Function GetActiveWindow Lib "user32.dll" Alias "GetActiveWindow" () As UInteger
    Public Declare Auto Function GetForegroundWindow Lib "user32" () As UInteger

    <DllImport("user32.dll", EntryPoint:="GetWindowTextLength", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function GetWindowTextLength(ByVal hwnd As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' This is the ANSI entry point. cch is the buffer size, including the terminating null.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" _
    (ByVal hwnd As IntPtr, ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer

    Private Declare Function GetTickCountNative Lib "kernel32" Alias "GetTickCount" () As UInteger

    Public Shared Function GetTickCount() As Long
        Return GetTickCountNative()
    End Function

    ''' <summary>
    ''' These are PlaySound flags and can be combined with Or. SND_ASYNC returns without waiting for
    ''' the sound to finish.
    ''' </summary>
    Public Const SND_SYNC = &H0
    Public Const SND_ASYNC = &H1
    Public Const SND_NODEFAULT = &H2
    Public Const SND_LOOP = &H8
    Public Const SND_NOSTOP = &H10

    ''' <summary>
    ''' dwMilliseconds sets how long the box stays open before it closes by itself.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="MessageBoxTimeoutW", CharSet:=CharSet.Unicode, SetLastError:=True)>
    Public Shared Function MessageBoxTimeOut(
        ByVal hWnd As IntPtr,
        <MarshalAs(UnmanagedType.LPWStr)> ByVal lpText As String,
        <MarshalAs(UnmanagedType.LPWStr)> ByVal lpCaption As String,
        <MarshalAs(UnmanagedType.U4)> ByVal uType As UInt32,
        <MarshalAs(UnmanagedType.U2)> ByVal wLanguage As Int16,
        <MarshalAs(UnmanagedType.U4)> ByVal dwMilliseconds As Int32) As <MarshalAs(UnmanagedType.U4)> UInt32
    End Function
End Class
