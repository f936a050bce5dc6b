''' <summary>
''' Handlers that every browser window of the program shares: certificate checks, load failures and
''' search requests.
''' </summary>
Public Class WebViewTool

    ''' <summary>
    ''' For a page whose certificate the user accepted despite an error, the page is marked Bad, so
    ''' the window can show that it is not secure.
    ''' </summary>
    Public Shared Function BeforeRequestLoadHandler(ByVal window As Window, ByVal sender As Object, ByVal e As EO.WebBrowser.BeforeRequestLoadEventArgs) As CertificateType
        If e.Canceled Then Return CertificateType.NoneOrValid
        If SSLCertificatesPermissions.IsAllowedUrl(SiteOf(e.Request.Url)) Then Return CertificateType.Bad
        Return CertificateType.NoneOrValid
    End Function

    ''' <summary>
    ''' A site whose certificate the user accepted before loads at once; otherwise the user is asked.
    ''' Yes accepts the site for the session, No refuses the page and asks again next time. True when
    ''' the page goes on with its bad certificate.
    ''' </summary>
    Public Shared Function CertificateErrorHandler(ByVal window As Window, ByVal sender As Object, ByVal e As EO.WebBrowser.CertificateErrorEventArgs) As Boolean
        Dim site As String = SiteOf(e.Url)
        If SSLCertificatesPermissions.IsAllowedUrl(site) Then
            e.Continue()
            Return True
        End If
        Dim answer As MessageBoxResult = MessageBox.Show(window, "The security certificate of " & site & " is not valid." & vbCrLf & "Do you want to open the page anyway?", App.Name, MessageBoxButton.YesNo, MessageBoxImage.Warning)
        If answer = MessageBoxResult.Yes Then
            SSLCertificatesPermissions.AllowAccessToSite(site)
            e.Continue()
            Return True
        End If
        SSLCertificatesPermissions.AskPermissionEveryTime(site)
        e.Cancel()
        Return False
    End Function

    ''' <summary>
    ''' Shows why a page could not be loaded in place of the page. A private window does not show
    ''' the address, and the split view gets the short form.
    ''' </summary>
    Public Shared Sub LoadFailed(ByVal webView As EO.WebBrowser.WebView, ByVal e As EO.WebBrowser.LoadFailedEventArgs, ByVal isPrivate As Boolean, ByVal isSplitView As Boolean)
        Dim address As String = If(isPrivate, "The page", System.Net.WebUtility.HtmlEncode(e.Url))
        Dim html As String = "<html><head><title>Page not loaded</title></head><body><h3>" & address & " could not be loaded.</h3>"
        If Not isSplitView Then html &= "<p>" & System.Net.WebUtility.HtmlEncode(e.ErrorMessage) & "</p>"
        webView.LoadHtml(html & "</body></html>")
    End Sub

    ''' <summary>
    ''' The program's search statistics service is not part of this build: the query is only traced.
    ''' </summary>
    Public Shared Sub SendSearchRequest(ByVal query As String)
        Debug.Print("search request not sent (no statistics service): " & query)
    End Sub

    Public Shared Function IsPayPalUrl(ByVal url As String) As Boolean
        Return SiteOf(url).EndsWith("paypal.com", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The host of an address, or the address itself when it has none.</summary>
    Private Shared Function SiteOf(ByVal url As String) As String
        Dim address As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Absolute, address) AndAlso address.Host <> "" Then Return address.Host
        Return If(url, "")
    End Function
End Class
