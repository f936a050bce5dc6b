' Shows a status text in a fixed 100 by 20 light-gray box, made visible with no margin.
Imports System.Windows
Imports System.Windows.Media

Public Class MainWindowStatusMessage

    Public Sub New()
        InitializeComponent()
    End Sub

    Sub SetMessage(ByVal str As String)
        txtMessage.Visibility = Windows.Visibility.Visible
        txtMessage.Margin = New Thickness(0, 0, 0, 0)
        txtMessage.Text = str
        Background = Brushes.LightGray
        Height = 20
        Width = 100
    End Sub

End Class
