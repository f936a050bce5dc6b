''' <summary>
''' The dock item that shows one tab's page in the main window's web-views host.
''' </summary>
Public Class WebViewItem
    Inherits EO.Wpf.DockItem

    Private ReadOnly m_page As WebPage

    Public Sub New(ByVal mainWindow As MainWindow, ByVal webView As EO.WebBrowser.WebView)
        m_page = New WebPage(mainWindow, webView)
        Content = m_page.WebControl
    End Sub

    Public ReadOnly Property Page As WebPage
        Get
            Return m_page
        End Get
    End Property
End Class
