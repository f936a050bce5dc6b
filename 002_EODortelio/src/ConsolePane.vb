''' <summary>
''' The developer tools' console: the console messages of the page it is attached to.
''' </summary>
Public Class ConsolePane
    Inherits UserControl

    Private ReadOnly m_list As New ListBox

    Public Sub New()
        Content = m_list
    End Sub

    Public Sub Attach(ByVal page As WebPage)
        m_list.ItemsSource = page.Messages
    End Sub
End Class
