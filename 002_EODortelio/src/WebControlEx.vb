''' <summary>
''' The browser element of a page. Domain stays empty until the page's document is ready; then it
''' holds the host of the page's address, and DOMIsReady and DOMIsReadyEx are raised.
''' </summary>
Public Class WebControlEx
    Inherits EO.WebBrowser.Wpf.WebControl

    Private m_domain As String = ""
    Private m_view As EO.WebBrowser.WebView

    Public Event DOMIsReady(ByVal webView As EO.WebBrowser.WebView)
    Public Event DOMIsReadyEx(ByVal webControl As WebControlEx)

    Public Sub New()
        Attach(WebView)
    End Sub

    Public Shadows Property WebView As EO.WebBrowser.WebView
        Get
            Return MyBase.WebView
        End Get
        Set(value As EO.WebBrowser.WebView)
            MyBase.WebView = value
            Attach(value)
        End Set
    End Property

    Public ReadOnly Property Domain As String
        Get
            Return m_domain
        End Get
    End Property

    Private Sub Attach(ByVal view As EO.WebBrowser.WebView)
        If m_view IsNot Nothing Then RemoveHandler m_view.LoadCompleted, AddressOf View_LoadCompleted
        m_view = view
        m_domain = ""
        If m_view IsNot Nothing Then AddHandler m_view.LoadCompleted, AddressOf View_LoadCompleted
    End Sub

    Private Sub View_LoadCompleted(ByVal sender As Object, ByVal e As EO.WebBrowser.LoadCompletedEventArgs)
        Dim address As Uri = Nothing
        m_domain = If(Uri.TryCreate(m_view.Url, UriKind.Absolute, address), address.Host, "")
        RaiseEvent DOMIsReady(m_view)
        RaiseEvent DOMIsReadyEx(Me)
    End Sub
End Class
