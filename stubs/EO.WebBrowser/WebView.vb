' Stand-in for EO.WebBrowser.WebView, a browser engine that is not rebuilt here.
' It keeps the state a browser keeps: the address, a back/forward history, the loaded HTML and its
' title. Navigating raises BeforeNavigate, and the navigation goes on unless a handler cancels it or
' calls StopLoad. Nothing is fetched from the network: an address loads as an empty page. The view is
' a read-only text box placed in the host window given to Create; it shows the page's text, and its
' keys, mouse and right click raise KeyDown, MouseEnter and BeforeContextMenu.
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

        ''' <summary>Places the view in the given host window and loads the address set before.</summary>
        Public Sub Create(ByVal hwnd As IntPtr)
            Dim host As Control = Control.FromHandle(hwnd)
            If host IsNot Nothing Then
                m_view = New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .Text = GetText()}
                AddHandler m_view.KeyDown, Sub(s, e) RaiseEvent KeyDown(Me, New WndMsgEventArgs(&H100, CInt(e.KeyCode)))
                AddHandler m_view.MouseEnter, Sub(s, e) RaiseEvent MouseEnter(Me, e)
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
            If Navigate(url) Then
                If m_index < m_history.Count - 1 Then m_history.RemoveRange(m_index + 1, m_history.Count - m_index - 1)
                m_history.Add(url)
                m_index = m_history.Count - 1
            End If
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
            If Navigate(m_history(target)) Then m_index = target
            Return New NavigationTask(m_url)
        End Function

        ''' <summary>Raises BeforeNavigate and, unless it is stopped, makes the address the current page.</summary>
        Private Function Navigate(ByVal url As String) As Boolean
            Dim e As New BeforeNavigateEventArgs(url)
            m_stopped = False
            RaiseEvent BeforeNavigate(Me, e)
            If e.Cancel OrElse m_stopped Then Return False
            m_url = url
            ShowPage("", url)
            RaiseEvent UrlChanged(Me, EventArgs.Empty)
            Return True
        End Function

        ''' <summary>Loads the given HTML as the page; its title element becomes the title.</summary>
        Public Function LoadHtml(ByVal html As String) As NavigationTask
            Dim m As Match = Regex.Match(If(html, ""), "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            ShowPage(If(html, ""), If(m.Success, System.Net.WebUtility.HtmlDecode(m.Groups(1).Value.Trim()), ""))
            Return New NavigationTask(m_url)
        End Function

        Private Sub ShowPage(ByVal html As String, ByVal title As String)
            m_html = html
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

        ''' <summary>Runs an editing command on the view; CommandIds.Copy copies the selected text.</summary>
        Public Sub ExecCommand(ByVal command As Integer)
            If command = CommandIds.Copy AndAlso m_view IsNot Nothing AndAlso m_view.SelectionLength > 0 Then
                Clipboard.SetText(m_view.SelectedText)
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
    End Class
End Namespace
