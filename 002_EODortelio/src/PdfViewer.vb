''' <summary>
''' Shows a PDF file that the user picks, in a browser view.
''' </summary>
Public Class PdfViewer
    Inherits Window

    Private ReadOnly m_webControl As New WebControlEx

    Public Sub New()
        Title = "PDF Viewer"
        Width = 800
        Height = 600
        Content = m_webControl
        ' The file dialog waits for Loaded so that it can open with this window as its owner.
        AddHandler Loaded, AddressOf PdfViewer_Loaded
    End Sub

    Private Sub PdfViewer_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim dlg As New Microsoft.Win32.OpenFileDialog()
        dlg.Filter = "PDF documents (*.pdf)|*.pdf"
        If dlg.ShowDialog(Me) = True Then
            Title = IO.Path.GetFileName(dlg.FileName)
            ' New Uri(...).AbsoluteUri turns the local path into a file address that the view can
            ' load.
            m_webControl.WebView.LoadUrl(New Uri(dlg.FileName).AbsoluteUri)
        Else
            ' A canceled dialog leaves nothing to show, so the window closes itself.
            Close()
        End If
    End Sub
End Class
