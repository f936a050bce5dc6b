' Hosts a browser window that searches for a piece of text and lets the user read, quote and
' reference the results. On load it creates the WebView if none was supplied, attaches it to
' m_webControl, builds the ExportManager and UI helpers, hooks the view's events and navigates to
' SearchSting plus the URL-encoded SelectedSting. The references action reads the page's current
' selection with a queued script and runs the same search again with it. Each DOM-ready event
' records a visual history entry unless the owning MainWindow is in private mode. Many IMyWindow
' members forward to m_mainWindow, so AssignOwner must run before they or the DOM-ready handler
' are used.
Imports EO.Pdf
Imports EO.Wpf
Imports EO.WebBrowser
Imports EO.WebEngine
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class ReferencesWindow
    Inherits System.Windows.Window
    Implements IMyWindow

    ''' <summary>
    ''' A caller may set this before the window loads; Window_Loaded creates a new WebView only when
    ''' it is still Nothing.
    ''' </summary>
    Public m_WebView As WebView

    ''' <summary>
    ''' Raised by CommonQuoteCopy with this window's UI helper and the view being quoted; the window
    ''' does no quoting itself.
    ''' </summary>
    Public Event QuoteReferencesEvent(ByVal ui As UI, ByVal webView As WebView)

    Public m_mainWindow As MainWindow
    ''' <summary>
    ''' Text searched for; it must be set before Loaded for the first navigation, and
    ''' ReferencesClickCallback replaces it with the page selection.
    ''' </summary>
    Public SelectedSting As String
    ''' <summary>
    ''' Prefix that the encoded selection is appended to, so a prefix ending in "?q=" with selection
    ''' "a b" navigates to "...?q=a%20b".
    ''' </summary>
    Public SearchSting As String
    Dim m_export As ExportManager
    Dim m_ui As UI

    ''' <summary>
    ''' Holds the queued selection script so ReferencesClickCallback can read its Result; a second
    ''' click before the first finishes overwrites it.
    ''' </summary>
    Private m_ReferencesScriptCall As ScriptCall
    ''' <summary>
    ''' Last right-click position, which is handed to the context menu so it opens where the user
    ''' clicked.
    ''' </summary>
    Private m_mousePoint As New System.Drawing.Point()

    ''' <summary>
    ''' Raised with the requested URL when a page asks for a new window; this window does not open
    ''' it itself.
    ''' </summary>
    Public Event NewPage(ByVal url As String)

    ''' <summary>
    ''' Sets both the field used by the forwarding members and the WPF Owner, so this window stays
    ''' tied to the main window.
    ''' </summary>
    Public Sub AssignOwner(ByRef _owner As MainWindow)

        m_mainWindow = _owner
        Owner = _owner
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        If m_WebView Is Nothing Then
            m_WebView = New WebView()
        End If

        m_webControl.WebView = m_WebView

        ' Both helpers are built after the view is attached to m_webControl, because they are
        ' given the control and the view.
        m_export = New ExportManager(Me, m_webControl)
        m_ui = New UI(m_export, Me, Me, Me.m_WebView, Dispatcher)

        AddHandler m_WebView.BeforeContextMenu, AddressOf WebView_BeforeContextMenu
        AddHandler m_WebView.BeforeRequestLoad, AddressOf WebView_BeforeRequestLoad
        AddHandler m_WebView.CertificateError, AddressOf WebView_CertificateErrorHandler
        AddHandler m_WebView.MouseDown, AddressOf WebView_MouseDown
        AddHandler m_WebView.MouseEnter, AddressOf WebView_MouseEnter
        AddHandler m_WebView.NewWindow, AddressOf WebView_NewWindow
        AddHandler m_WebView.UrlChanged, AddressOf WebView_UrlChanged
        AddHandler m_webControl.DOMIsReady, AddressOf WebViewTool_DOMIsReady


        ' Handlers are attached before this first navigation so its events are seen. The
        ' selection is appended to the search prefix URL-encoded.
        m_WebView.Url = SearchSting + Uri.EscapeDataString(SelectedSting)

    End Sub

    ''' <summary>
    ''' Detaches every handler attached in Window_Loaded, so a WebView supplied from outside no
    ''' longer calls into this closed window.
    ''' </summary>
    Private Sub ReferencesWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        RemoveHandler m_WebView.BeforeContextMenu, AddressOf WebView_BeforeContextMenu
        RemoveHandler m_WebView.BeforeRequestLoad, AddressOf WebView_BeforeRequestLoad
        RemoveHandler m_WebView.CertificateError, AddressOf WebView_CertificateErrorHandler
        RemoveHandler m_WebView.MouseDown, AddressOf WebView_MouseDown
        RemoveHandler m_WebView.MouseEnter, AddressOf WebView_MouseEnter
        RemoveHandler m_WebView.NewWindow, AddressOf WebView_NewWindow
        RemoveHandler m_WebView.UrlChanged, AddressOf WebView_UrlChanged
        RemoveHandler m_webControl.DOMIsReady, AddressOf WebViewTool_DOMIsReady

        m_ui.Unload(m_WebView)
    End Sub

    Private Sub WebView_BeforeContextMenu(sender As Object, e As BeforeContextMenuEventArgs)

        ' Image right-clicks are flagged so the UI helper can offer image actions;
        ' MenuReferencesClick is the action for the references item.
        Dim isImage As Boolean = e.MenuInfo.MediaType = ContextMenuMediaType.Image
        m_ui.ShowContextMenu(sender, e, AddressOf MenuReferencesClick, m_mousePoint, isImage)
    End Sub

    Private Sub WebView_BeforeRequestLoad(sender As Object, e As BeforeRequestLoadEventArgs)


        ' Request filtering is shared with the other windows through WebViewTool, with this window
        ' passed as the host.
        WebViewTool.BeforeRequestLoadHandler(Me, sender, e)
    End Sub

    Private Sub WebView_CertificateErrorHandler(sender As Object, e As CertificateErrorEventArgs)

        WebViewTool.CertificateErrorHandler(Me, sender, e)

    End Sub

    Private Sub WebView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        ' Only right clicks are recorded, because only they open the context menu that uses the
        ' position.
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then

            ' Save the mouse position so we can use it later.
            m_mousePoint = e.Location

        End If

    End Sub

    Private Sub WebView_MouseEnter(sender As Object, e As EventArgs)
        ' Focusing on hover lets keyboard input reach the page without a click first.
        m_WebView.SetFocus()

    End Sub

    Public Sub WebView_NewWindow(sender As Object, e As NewWindowEventArgs)
        ' The browser has requested to open a new window (e.g. a popup).
        RaiseEvent NewPage(e.TargetUrl)
    End Sub


    Private Sub WebView_UrlChanged(sender As Object, e As EventArgs)
        ' Display the current URL in the text box.
        m_txtURL.Text = m_WebView.Url
    End Sub

    ''' <summary>
    ''' Runs on every DOM-ready event; the saver queues its work at idle priority, so the page is
    ''' not captured right away.
    ''' </summary>
    Public Sub WebViewTool_DOMIsReady(ByVal webView As WebView)

        ' Save current web view
        If Not m_mainWindow.IsPrivateMode Then
            Dim visSaver As New VisualHistorySaver(webView, m_webControl.Domain)
            visSaver.Save(Dispatcher)
        End If

    End Sub

    Private Sub btnRload_Click(sender As Object, e As EventArgs) Handles btnReload.Click

        m_WebView.Reload(True)

    End Sub

    Private Sub btnForward_Click(sender As Object, e As EventArgs) Handles btnForward.Click
        m_WebView.GoForward()

    End Sub

    Private Sub btnBack_Click(sender As Object, e As EventArgs) Handles btnBack.Click
        m_WebView.GoBack()
    End Sub

    Private Sub btnQuote_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnQuote.Click
        m_ui.QuoteSelection(m_WebView, m_webControl.Domain)
    End Sub

    Private Sub btnRef_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btnRef.Click
        ' Passing Nothing is harmless because MenuReferencesClick ignores both arguments.
        MenuReferencesClick(Nothing, Nothing)
    End Sub

    Private Sub m_txtURL_KeyDown(sender As Object, e As KeyEventArgs) Handles m_txtURL.KeyDown

        ' Change the current URL when the user presses Enter.
        If e.Key = Key.Enter Then
            m_WebView.Url = m_txtURL.Text
        End If

    End Sub

    Private Sub m_txtURL_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles m_txtURL.MouseDoubleClick
        ' Select the entire content of the textbox.
        m_txtURL.SelectAll()
    End Sub

    ''' <summary>
    ''' The script runs asynchronously; ReferencesClickCallback runs when it completes and reads the
    ''' result through m_ReferencesScriptCall.
    ''' </summary>
    Public Sub MenuReferencesClick(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' Send calls to the browser control to run the script. This script returns the current selection text.
        Dim scriptCall As New ScriptCall("window.getSelection().toString();", AddressOf ReferencesClickCallback)
        m_ReferencesScriptCall = m_WebView.QueueScriptCall(scriptCall)

    End Sub

    Private Sub CommonQuoteCopy(webView As WebView) Implements IMyWindow.CommonQuoteCopy
        RaiseEvent QuoteReferencesEvent(m_ui, webView)
    End Sub

    Public Sub ReferencesClickCallback()
        ' The selection becomes the new search text, so "x&y" is sent as "x%26y" after the prefix.
        SelectedSting = m_ReferencesScriptCall.Result.ToString()
        m_WebView.Url = SearchSting + Uri.EscapeDataString(SelectedSting)
    End Sub

    Public Function GetWebView() As WebView Implements IMyWindow.GetWebView
        Return m_WebView
    End Function

    Public Function GetWebControl() As WebControlEx Implements IMyWindow.GetWebControl
        Return Me.m_webControl
    End Function

    ''' <summary>
    ''' This window always allows images, whatever the main window's setting.
    ''' </summary>
    Public Function IsUseImages() As Boolean Implements IMyWindow.IsUseImages
        Return True
    End Function

    ''' <summary>
    ''' This and the magic-copy members below need AssignOwner to have run, because they call
    ''' m_mainWindow directly.
    ''' </summary>
    Public Sub MagicCopy(source As String) Implements IMyWindow.MagicCopy
        m_mainWindow.MagicCopy(source)
    End Sub

    Public Sub OpenImageInNewTab(imageURL As String) Implements IMyWindow.OpenImageInNewTab
        m_mainWindow.OpenImageInNewTab(imageURL)
    End Sub

    Private Sub ReferencesWindow_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

    End Sub

    Public Function IsMagicCopyEnabled() As Boolean Implements IMyWindow.IsMagicCopyEnabled
        Return m_mainWindow.IsMagicCopyEnabled()
    End Function

    Public Sub ResumeMagicCopyTimer() Implements IMyWindow.ResumeMagicCopyTimer
        m_mainWindow.ResumeMagicCopyTimer()
    End Sub

    Public Sub TemporarilyStopMagicCopyTimer() Implements IMyWindow.TemporarilyStopMagicCopyTimer
        m_mainWindow.TemporarilyStopMagicCopyTimer()
    End Sub

End Class
