' Shows a modal About dialog whose labels are filled on load from the entry assembly's version and
' the shared hosts version string. Its link buttons pass their addresses to the owning window's
' ShowURL.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' The About window.
''' </summary>
Partial Public Class About

    Public Shared Sub Show(ByVal owner As Window, ByVal moreInfo As String)

        Dim aboutWindow As New About()
        ' The link handlers read Owner back, so it must be set before ShowDialog.
        aboutWindow.Owner = owner

        aboutWindow.ShowDialog()
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
        lblVersion.Text = System.Reflection.Assembly.GetEntryAssembly().GetName().Version.ToString() & " (beta version)"

        txtHostsDate.Text = " - " & g_s_Hosts_version
    End Sub

    'need this to be called on pressing "Ok" in About box.
    Private Sub Button_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Me.Close()

    End Sub

    Private Sub buttonClose_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Owner must be a MainWindow: any other window makes DirectCast throw, and Nothing fails
        ' at ShowURL.
        Dim m_w As MainWindow = DirectCast(Me.Owner, MainWindow)
        m_w.ShowURL("http://www.product-home.example/")

    End Sub
    Private Sub linkMVPS_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim m_w As MainWindow = DirectCast(Me.Owner, MainWindow)
        m_w.ShowURL("http://winhelp2002.mvps.org/hosts.htm")
    End Sub

End Class
