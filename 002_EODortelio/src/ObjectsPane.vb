''' <summary>
''' The developer tools' objects view: what the page it is attached to holds, address, title,
''' domain, zoom and certificate state.
''' </summary>
Public Class ObjectsPane
    Inherits UserControl

    Private ReadOnly m_list As New ListBox

    Public Sub New()
        Content = m_list
    End Sub

    Public Sub Attach(ByVal page As WebPage)
        m_list.Items.Clear()
        If page Is Nothing Then Return
        m_list.Items.Add("Url: " & page.WebView.Url)
        m_list.Items.Add("Title: " & page.WebView.Title)
        m_list.Items.Add("Domain: " & page.Domain)
        m_list.Items.Add("ZoomFactor: " & page.WebView.ZoomFactor)
        m_list.Items.Add("Certificate: " & page.m_certificateType.ToString())
    End Sub
End Class
