' Saves the favicon of a WebView's current page through DBHandler, keyed by the page URL and the
' domain, and skips empty and about:blank pages. SaveThread runs directly on the caller's thread
' and shows an error box when saving fails for a non-empty domain.
Imports System.Data.SqlClient
Imports System.Windows

Public Class FavIcon
    Dim m_webView As EO.WebBrowser.WebView
    Public Sub SaveToDatabase(webView As EO.WebBrowser.WebView, domain As String)
        m_webView = webView
        Call SaveThread(domain)
    End Sub

    Private Sub SaveThread(domain As String)
        If m_webView.Url.Length = 0 Or m_webView.Url = "about:blank" Then Exit Sub
        Dim clsDBHandler = New DBHandler
        Dim exc As Exception = Nothing

        Dim url As String = m_webView.Url
        ' A 300-character URL is stored as its first 250 characters.
        If url.Length > 250 Then
            url = url.Substring(0, 250)
        End If

        Dim res As Boolean = clsDBHandler.SaveFavicon(url, m_webView.Favicon, domain)
        If Not res AndAlso domain <> "" Then
            MessageBox.Show("Failed to save Visited Site favorite icon", "Configuration", MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub
End Class
