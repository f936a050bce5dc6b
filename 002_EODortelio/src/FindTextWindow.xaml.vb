' Runs a find-in-page dialog over a WebView. The first Search opens a find session with the typed
' text and the match-case setting, and each later Search moves that session to the next or
' previous match, depending on the radio choice. StopSearch ends the session and raises the
' first-search flag again, so the next Search opens a new session. It runs when the text changes,
' when match case is toggled, on Cancel and on closing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interop
Imports EO.WebBrowser

Partial Public Class FindTextWindow
    Inherits Window

    Private m_findSession As FindSession = Nothing

    Public m_webView As WebView = Nothing

    ''' <summary>
    ''' True means the next Search must open a session. It is also true after StopSearch, when
    ''' m_findSession still holds the stopped session.
    ''' </summary>
    Private m_firstSearch As Boolean = True

    Public Sub New(ByVal webView As WebView)

        ' This call is required by the designer.
        InitializeComponent()
        m_webView = webView
        ' Add any initialization after the InitializeComponent() call.
        txtText.Focus()
    End Sub

    Private Sub Search()
        If m_firstSearch Then
            ' Text and case are fixed for the life of the session, which is why changing either
            ' one first calls StopSearch.
            m_findSession = m_webView.StartFindSession(txtText.Text, chkMatchCase.IsChecked.Value)
            m_firstSearch = False
        Else
            ' GetValueOrDefault treats an unset radio as False, so the search goes to the previous
            ' match.
            If radioNextMatch.IsChecked.GetValueOrDefault() Then
                m_findSession.Next()
            Else
                m_findSession.Previous()
            End If
        End If
    End Sub

    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnSearch.Click
        Search()
    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub

    Private Sub btncancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnCancel.Click
        StopSearch()
        e.Handled = True
        [Close]()
    End Sub

    Private Sub txtText_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs) Handles txtText.TextChanged
        StopSearch()
        ' Every edit restarts the search: typing "ab" stops the session for "a" and starts a new
        ' one for "ab".
        Search()
    End Sub

    Private Sub StopSearch()
        If m_findSession IsNot Nothing Then
            m_findSession.Stop()
        End If
        m_firstSearch = True
    End Sub

    Private Sub chkMatchCase_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles chkMatchCase.Checked, chkMatchCase.Unchecked
        StopSearch()
    End Sub

    Private Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        StopSearch()
    End Sub

    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Enter behaves like the Search button.
        If e.Key = Key.Return Then
            Call Search()
        End If
    End Sub

End Class
