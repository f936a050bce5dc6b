' Stand-in for the event types of the EO.WebBrowser engine (see WebView.vb).
Namespace EO.WebBrowser
    Public Delegate Sub BeforeNavigateHandler(ByVal sender As Object, ByVal e As BeforeNavigateEventArgs)
    Public Delegate Sub BeforeContextMenuHandler(ByVal sender As Object, ByVal e As BeforeContextMenuEventArgs)
    Public Delegate Sub ConsoleMessageHandler(ByVal sender As Object, ByVal e As ConsoleMessageEventArgs)
    Public Delegate Sub CertificateErrorHandler(ByVal sender As Object, ByVal e As CertificateErrorEventArgs)
    Public Delegate Sub WndMsgEventHandler(ByVal sender As Object, ByVal e As WndMsgEventArgs)
    Public Delegate Sub LoadFailedEventHandler(ByVal sender As Object, ByVal e As LoadFailedEventArgs)
    Public Delegate Sub NewWindowHandler(ByVal sender As Object, ByVal e As NewWindowEventArgs)

    Public Class BeforeNavigateEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Public Sub New(ByVal newUrl As String)
            Me.NewUrl = newUrl
        End Sub

        Public ReadOnly Property NewUrl As String
    End Class

    Public Class BeforeContextMenuEventArgs
        Inherits EventArgs

        Public Sub New(ByVal x As Integer, ByVal y As Integer)
            MenuInfo = New ContextMenuInfo With {.X = x, .Y = y}
        End Sub

        Public ReadOnly Property Menu As New BrowserContextMenu
        Public ReadOnly Property MenuInfo As ContextMenuInfo
    End Class

    Public Class BrowserContextMenu
        Public ReadOnly Property Items As New List(Of BrowserMenuItem)
    End Class

    Public Class BrowserMenuItem
        Public Property Text As String
        Public Property CommandId As Integer
    End Class

    Public Class ContextMenuInfo
        Public Property X As Integer
        Public Property Y As Integer
        Public Property MediaType As ContextMenuMediaType
        Public Property Suggestions As String() = New String() {}


    End Class

    Public Class ConsoleMessageEventArgs
        Inherits EventArgs

        Public Sub New(ByVal source As String, ByVal lineNumber As Integer, ByVal message As String)
            Me.Source = source
            Me.LineNumber = lineNumber
            Me.Message = message
        End Sub

        Public ReadOnly Property Source As String
        Public ReadOnly Property LineNumber As Integer
        Public ReadOnly Property Message As String
    End Class

    Public Class CertificateErrorEventArgs
        Inherits EventArgs

        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub

        Public ReadOnly Property Url As String

        ''' <summary>
        ''' Empty bodies: in EO.WebBrowser, Continue lets the page load despite the certificate
        ''' error and Cancel stops it. In this stub neither call has any effect, so only the
        ''' caller's own bookkeeping changes.
        ''' </summary>
        Public Sub [Continue]()
        End Sub

        Public Sub Cancel()
        End Sub

    End Class

    Public Class WndMsgEventArgs
        Inherits EventArgs

        Public Sub New(ByVal message As Integer, ByVal wParam As Integer)
            Me.Message = message
            Me.WParam = New IntPtr(wParam)
        End Sub

        Public ReadOnly Property Message As Integer
        Public ReadOnly Property WParam As IntPtr
    End Class

    Public Class LoadFailedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal url As String, ByVal errorMessage As String)
            Me.Url = url
            Me.ErrorMessage = errorMessage
        End Sub

        Public ReadOnly Property Url As String
        Public ReadOnly Property ErrorMessage As String
    End Class

    Public Class NewWindowEventArgs
        Inherits EventArgs

        Public Sub New(ByVal targetUrl As String)
            Me.TargetUrl = targetUrl
        End Sub

        Public ReadOnly Property TargetUrl As String
        Public Property Accepted As Boolean
        Public Property WebView As WebView

    End Class
End Namespace
