' Stand-in for EO.WebBrowser.WebView, a browser engine that is not rebuilt here.
' It keeps the state a browser keeps: the address, a back/forward history, the loaded HTML and its
' title. Navigating raises BeforeNavigate, and the navigation goes on unless a handler cancels it or
' calls StopLoad. A navigation fetches nothing from the network: an address loads as an empty page;
' Download alone fetches its address into a file. The view is a read-only text box placed in the host
' window given to Create; it shows the page's text and no menu of its own, and its keys, mouse and
' right click raise KeyDown, MouseEnter and BeforeContextMenu.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace EO.WebBrowser
    Public Class WebView
        Implements IDisposable

        Private m_history As New List(Of String)
        Private m_index As Integer = -1
        Private m_url As String = ""
        Private m_html As String = ""
        Private m_title As String = ""
        Private m_stopped As Boolean
        Private m_view As TextBox

        Public Event BeforeNavigate As BeforeNavigateHandler
        Public Event BeforeContextMenu As BeforeContextMenuHandler
        Public Event MouseEnter As EventHandler
        Public Event FaviconChanged As EventHandler
        Public Event TitleChanged As EventHandler
        Public Event UrlChanged As EventHandler
        Public Event ConsoleMessage As ConsoleMessageHandler
        Public Event CertificateError As CertificateErrorHandler
        Public Event KeyDown As WndMsgEventHandler
        Public Event LoadFailed As LoadFailedEventHandler
        Public Event NewWindow As NewWindowHandler
        Public Event Activate As EventHandler
        Public Event Closed As WebViewClosedEventHandler
        Public Event LaunchUrl As LaunchUrlEventHandler
        Public Event LoadCompleted As LoadCompletedEventHandler
        Public Event RequestPermissions As RequestPermissionEventHandler
        Public Event BeforeRequestLoad As BeforeRequestLoadHandler
        Public Event BeforeSendHeaders As RequestEventHandler
        Public Event AfterReceiveHeaders As ResponseEventHandler
        Public Event BeforeDownload As BeforeDownloadHandler
        Public Event DownloadCompleted As DownloadEventHandler
        Public Event DownloadCanceled As DownloadEventHandler
        Public Event JSDialog As JSDialogEventHandler
        Public Event JSExtInvoke As JSExtInvokeHandler
        Public Event Command As CommandEventHandler
        Public Event RenderUnresponsive As RenderUnresponsiveEventHandler
        Public Event ScriptCallDone As ScriptCallDoneHandler
        Public Event StatusMessageChanged As EventHandler
        Public Event IsLoadingChanged As EventHandler
        Public Event IsReadyChanged As EventHandler
        Public Event CanGoBackChanged As EventHandler
        Public Event CanGoForwardChanged As EventHandler
        Public Event ZoomFactorChanged As EventHandler
        Public Event GotFocus As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseClick As MouseEventHandler

        Private m_handlers As New List(Of ResourceHandler)
        Private m_zoom As Double = 1.0
        Private m_loading As Boolean
        Private m_ready As Boolean
        Private m_scroll As System.Drawing.Point
        Private m_document As DOM.Document


        ''' <summary>Places the view in the given host window and loads the address set before.</summary>
        Public Sub Create(ByVal hwnd As IntPtr)
            Dim host As Control = Control.FromHandle(hwnd)
            If host IsNot Nothing Then
                m_view = New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .Text = GetText(), .ContextMenu = New ContextMenu()}
                AddHandler m_view.KeyDown, Sub(s, e)
                                               RaiseEvent KeyDown(Me, New WndMsgEventArgs(&H100, CInt(e.KeyCode)))
                                               For Each shortcut As Shortcut In If(Shortcuts, New Shortcut() {})
                                                   If CInt(shortcut.Key) = CInt(e.KeyCode) AndAlso shortcut.Control = e.Control AndAlso shortcut.Alt = e.Alt AndAlso shortcut.Shift = e.Shift Then
                                                       RaiseEvent Command(Me, New CommandEventArgs(shortcut.CommandId))
                                                   End If
                                               Next
                                           End Sub

                AddHandler m_view.MouseEnter, Sub(s, e) RaiseEvent MouseEnter(Me, e)
                AddHandler m_view.MouseDown, Sub(s, e) RaiseEvent MouseDown(Me, e)
                AddHandler m_view.MouseClick, Sub(s, e) RaiseEvent MouseClick(Me, e)
                AddHandler m_view.GotFocus, Sub(s, e)
                                                RaiseEvent GotFocus(Me, e)
                                                RaiseEvent Activate(Me, e)
                                            End Sub

                AddHandler m_view.MouseUp, Sub(s, e)
                                               If e.Button = MouseButtons.Right Then RaiseEvent BeforeContextMenu(Me, New BeforeContextMenuEventArgs(e.X, e.Y))
                                           End Sub
                host.Controls.Add(m_view)
            End If
            ' As in the engine, the address set before Create loads after the caller has attached its handlers.
            Dim start As String = m_url
            If start <> "" AndAlso host IsNot Nothing Then host.BeginInvoke(New Action(Sub() LoadUrl(start)))
        End Sub

        Public ReadOnly Property IsCreated As Boolean
            Get
                Return m_view IsNot Nothing
            End Get
        End Property

        ''' <summary>The current address; setting it navigates once the view is created.</summary>
        Public Property Url As String
            Get
                Return m_url
            End Get
            Set(value As String)
                If IsCreated Then LoadUrl(value) Else m_url = value
            End Set
        End Property

        Public ReadOnly Property Title As String
            Get
                Return m_title
            End Get
        End Property

        Public ReadOnly Property CanGoBack As Boolean
            Get
                Return m_index > 0
            End Get
        End Property

        Public ReadOnly Property CanGoForward As Boolean
            Get
                Return m_index < m_history.Count - 1
            End Get
        End Property

        Public Function LoadUrl(ByVal url As String) As NavigationTask
            Navigate(url, Sub()
                              If m_index < m_history.Count - 1 Then m_history.RemoveRange(m_index + 1, m_history.Count - m_index - 1)
                              m_history.Add(url)
                              m_index = m_history.Count - 1
                          End Sub)
            Return New NavigationTask(url)

        End Function

        Public Function GoBack() As NavigationTask
            Return Walk(-1)
        End Function

        Public Function GoForward() As NavigationTask
            Return Walk(1)
        End Function

        Private Function Walk(ByVal stepBy As Integer) As NavigationTask
            Dim target As Integer = m_index + stepBy
            If target < 0 OrElse target >= m_history.Count Then Return New NavigationTask(m_url)
            Navigate(m_history(target), Sub() m_index = target)

            Return New NavigationTask(m_url)
        End Function

        ''' <summary>
        ''' Raises BeforeNavigate and, unless it is stopped, makes the address the current page;
        ''' moveHistory moves the history to it before the page's events, so they see the new state.
        ''' </summary>
        Private Function Navigate(ByVal url As String, Optional ByVal moveHistory As Action = Nothing) As Boolean

            Dim e As New BeforeNavigateEventArgs(url)
            m_stopped = False
            RaiseEvent BeforeNavigate(Me, e)
            If e.Cancel OrElse m_stopped Then Return False
            Dim request As New Request(url, ResourceType.MainFrame)
            Dim r As New BeforeRequestLoadEventArgs(request)
            RaiseEvent BeforeRequestLoad(Me, r)
            If r.Canceled Then Return False
            RaiseEvent BeforeSendHeaders(Me, New RequestEventArgs(request))
            Dim backBefore As Boolean = CanGoBack, forwardBefore As Boolean = CanGoForward
            m_url = url
            If moveHistory IsNot Nothing Then moveHistory()
            SetLoading(True)

            RaiseEvent UrlChanged(Me, EventArgs.Empty)
            ShowPage(Fetch(request), url)
            FinishLoad(backBefore, forwardBefore)
            Return True
        End Function

        ''' <summary>
        ''' The page of an address: what a registered resource handler that claims it writes, or a
        ''' local HTML file; nothing is fetched from the network, so any other address is an empty page.
        ''' </summary>
        Private Function Fetch(ByVal request As Request) As String
            For Each handler As ResourceHandler In m_handlers
                If handler.Match(request) Then
                    Dim response As New Response()
                    handler.ProcessRequest(request, response)
                    RaiseEvent AfterReceiveHeaders(Me, New ResponseEventArgs(response))
                    Return response.GetText()
                End If
            Next
            Dim address As Uri = Nothing
            If Uri.TryCreate(request.Url, UriKind.Absolute, address) AndAlso address.IsFile AndAlso IO.File.Exists(address.LocalPath) Then
                Return IO.File.ReadAllText(address.LocalPath)
            End If
            Return ""
        End Function

        Private Sub SetLoading(ByVal value As Boolean)
            If m_loading = value Then Return
            m_loading = value
            RaiseEvent IsLoadingChanged(Me, EventArgs.Empty)
        End Sub

        Private Sub FinishLoad(ByVal backBefore As Boolean, ByVal forwardBefore As Boolean)
            SetLoading(False)
            If Not m_ready Then
                m_ready = True
                RaiseEvent IsReadyChanged(Me, EventArgs.Empty)
            End If
            RaiseEvent LoadCompleted(Me, New LoadCompletedEventArgs(m_url))
            If backBefore <> CanGoBack Then RaiseEvent CanGoBackChanged(Me, EventArgs.Empty)
            If forwardBefore <> CanGoForward Then RaiseEvent CanGoForwardChanged(Me, EventArgs.Empty)
        End Sub


        ''' <summary>Loads the given HTML as the page; its title element becomes the title.</summary>
        Public Function LoadHtml(ByVal html As String) As NavigationTask
            ShowPage(If(html, ""), "")

            FinishLoad(CanGoBack, CanGoForward)
            Return New NavigationTask(m_url)

        End Function

        Private Sub ShowPage(ByVal html As String, ByVal title As String)
            m_html = html
            m_document = Nothing
            Dim m As Match = Regex.Match(html, "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then title = System.Net.WebUtility.HtmlDecode(m.Groups(1).Value.Trim())

            If m_view IsNot Nothing Then m_view.Text = GetText()
            If title <> m_title Then
                m_title = title
                RaiseEvent TitleChanged(Me, EventArgs.Empty)
            End If
        End Sub

        ''' <summary>Stops the navigation that is starting, when called from a BeforeNavigate handler.</summary>
        Public Sub StopLoad()
            m_stopped = True
        End Sub

        ''' <summary>The text of the loaded page, without its markup, scripts and styles.</summary>
        Public Function GetText() As String
            Dim s As String = Regex.Replace(m_html, "<(script|style|title)[^>]*>.*?</\1>", "", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            s = Regex.Replace(s, "<[^>]*>", " ")
            Return System.Net.WebUtility.HtmlDecode(Regex.Replace(s, "\s+", " ").Trim())
        End Function

        Public Sub SetFocus()
            If m_view IsNot Nothing Then m_view.Focus()
        End Sub

        ''' <summary>
        ''' Runs a command on the view: CommandIds.Copy copies the selected text, and a command of the
        ''' program's own (RegisterUserCommand) is handed back through the Command event. The engine's
        ''' other commands (print, source, spelling) are not part of the stand-in.
        ''' </summary>
        Public Sub ExecCommand(ByVal command As Integer)
            If command = CommandIds.Copy AndAlso m_view IsNot Nothing AndAlso m_view.SelectionLength > 0 Then
                Clipboard.SetText(m_view.SelectedText)
            ElseIf CommandIds.IsUserCommand(command) Then
                RaiseEvent Command(Me, New CommandEventArgs(command))
            End If
        End Sub


        Public Sub Reload(Optional ByVal ignoreCache As Boolean = False)
            If m_url <> "" Then Navigate(m_url)
        End Sub

        Public ReadOnly Property IsReady As Boolean
            Get
                Return m_ready
            End Get
        End Property

        Public ReadOnly Property IsLoading As Boolean
            Get
                Return m_loading
            End Get
        End Property

        ''' <summary>The stand-in has no script engine: scripts can be queued but are not run.</summary>
        Public ReadOnly Property CanEvalScript As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property ZoomFactor As Double
            Get
                Return m_zoom
            End Get
            Set(value As Double)
                If value = m_zoom Then Return
                m_zoom = value
                RaiseEvent ZoomFactorChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property StatusMessage As String = ""
        Public ReadOnly Property Favicon As System.Drawing.Image
        Public Property CustomUserAgent As String
        Public Property Engine As EO.WebEngine.Engine = EO.WebEngine.Engine.Default
        Public Property Shortcuts As Shortcut()
        Public Property IsNewWindow As Boolean

        Public ReadOnly Property HasFocus As Boolean
            Get
                Return m_view IsNot Nothing AndAlso m_view.Focused
            End Get
        End Property

        ''' <summary>The window of the view, once created.</summary>
        Public ReadOnly Property Handle As IntPtr
            Get
                Return If(m_view IsNot Nothing, m_view.Handle, IntPtr.Zero)
            End Get
        End Property

        ''' <summary>Without a script engine the script is not run and gives Nothing.</summary>
        Public Function EvalScript(ByVal script As String, Optional ByVal wait As Boolean = False) As Object
            Return Nothing
        End Function

        Public Function QueueScriptCall(ByVal script As String) As ScriptCall
            Return QueueScriptCall(New ScriptCall(script))
        End Function

        ''' <summary>The call completes at once, with no result since no script is run.</summary>
        Public Function QueueScriptCall(ByVal scriptCall As ScriptCall) As ScriptCall
            scriptCall.Complete(Me)

            RaiseEvent ScriptCallDone(Me, New ScriptCallDoneEventArgs(scriptCall))
            Return scriptCall
        End Function

        Public Sub RegisterResourceHandler(ByVal handler As ResourceHandler)
            m_handlers.Add(handler)
        End Sub

        Public Function GetScrollOffset() As System.Drawing.Point
            Return m_scroll
        End Function

        Public Sub SetScrollOffset(ByVal x As Integer, ByVal y As Integer)
            m_scroll = New System.Drawing.Point(x, y)
        End Sub

        Public Function GetPageSize() As System.Drawing.Size
            Return If(m_view IsNot Nothing, m_view.Size, System.Drawing.Size.Empty)
        End Function

        ''' <summary>A picture of the view as it is shown.</summary>
        Public Function Capture(Optional ByVal wholePage As Boolean = False) As System.Drawing.Image
            Dim size As System.Drawing.Size = GetPageSize()
            Dim image As New System.Drawing.Bitmap(Math.Max(size.Width, 1), Math.Max(size.Height, 1))
            If m_view IsNot Nothing Then m_view.DrawToBitmap(image, New System.Drawing.Rectangle(System.Drawing.Point.Empty, size))
            Return image
        End Function

        Public Function StartFindSession(ByVal text As String, ByVal matchCase As Boolean) As FindSession
            Return New FindSession(Me, text, matchCase)
        End Function

        Friend Sub SelectText(ByVal start As Integer, ByVal length As Integer)
            If m_view IsNot Nothing Then m_view.Select(start, length)
        End Sub

        ''' <summary>The stand-in's debug window: the page's address and HTML source.</summary>
        Public Sub ShowDebugUI()
            Dim source As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = m_html}
            Dim window As New Form With {.Text = "Debug: " & m_url, .Width = 700, .Height = 500}
            window.Controls.Add(source)
            window.Show()
        End Sub

        ''' <summary>
        ''' Downloads the address into the file: BeforeDownload first, then DownloadCompleted, or
        ''' DownloadCanceled when the address cannot be read.
        ''' </summary>
        Public Sub Download(ByVal url As String, ByVal fileName As String)
            Dim item As New DownloadItem(url, fileName)
            RaiseEvent BeforeDownload(Me, New BeforeDownloadEventArgs(item))
            Try
                Using client As New System.Net.WebClient()
                    client.DownloadFile(url, item.FullPath)
                End Using
                item.Finish()
                RaiseEvent DownloadCompleted(Me, New DownloadEventArgs(item))
            Catch ex As System.Net.WebException
                item.Cancel()
                RaiseEvent DownloadCanceled(Me, New DownloadEventArgs(item))
            End Try
        End Sub


        ''' <summary>The page's window object, with a document of the page's elements.</summary>
        Public Function GetDOMWindow() As DOM.Window
            If Not m_ready Then Return Nothing
            If m_document Is Nothing Then m_document = New DOM.Document(m_html)
            Return New DOM.Window(m_document)
        End Function

        Private m_closed As Boolean

        ''' <summary>
        ''' Closes the view once. Closed follows when the caller's thread is next free, as from the
        ''' engine, or at once where the thread has no message loop.
        ''' </summary>
        Public Sub Close(ByVal force As Boolean)
            If m_closed Then Return
            m_closed = True
            Dispose()
            Dim context As System.Threading.SynchronizationContext = System.Threading.SynchronizationContext.Current
            If context IsNot Nothing Then
                context.Post(Sub(state) RaiseEvent Closed(Me, New WebViewClosedEventArgs()), Nothing)
            Else
                RaiseEvent Closed(Me, New WebViewClosedEventArgs())
            End If
        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose

            If m_view IsNot Nothing Then m_view.Dispose()
        End Sub
    End Class

    ''' <summary>What a navigation call hands back.</summary>
    Public Class NavigationTask
        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub

        Public ReadOnly Property Url As String
    End Class

    Public Class CommandIds
        Public Const Copy As Integer = 113

        Private Shared ReadOnly m_userCommands As New List(Of String)

        ''' <summary>Gives a command of the program's own an id above the engine's commands, the same id for the same name.</summary>
        Public Shared Function RegisterUserCommand(ByVal name As String) As Integer
            SyncLock m_userCommands
                If Not m_userCommands.Contains(name) Then m_userCommands.Add(name)
                Return 10000 + m_userCommands.IndexOf(name)
            End SyncLock
        End Function

        Friend Shared Function IsUserCommand(ByVal command As Integer) As Boolean
            Return command >= 10000 AndAlso command < 10000 + m_userCommands.Count
        End Function

    End Class

End Namespace
