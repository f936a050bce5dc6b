Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Threading
Imports EO.Wpf
Imports EO.WebBrowser
Imports EO.WebBrowser.Wpf
''' <summary>
''' This class used for updating defined bookmark domain data
''' </summary>
''' <remarks></remarks>
Public Class BookmarkUpdateTask
    ''' <summary>
    ''' Id of the bookmark whose domain is taken from the next page that finishes loading.
    ''' </summary>
    Private m_id As Integer = 0

    ''' <summary>
    ''' Create object for updating bookmark according to id
    ''' </summary>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal id As Integer)
        m_id = id
    End Sub

    ''' <summary>
    ''' Prepare bookmark for update 
    ''' </summary>
    ''' <param name="webviewCtrl"></param>
    ''' <remarks></remarks>
    Public Sub Prepare(ByVal webviewCtrl As WebControlEx)
        AddHandler webviewCtrl.DOMIsReadyEx, AddressOf DOMIsReadyEx
    End Sub

    Private Sub DOMIsReadyEx(ByVal webviewCtrl As WebControlEx)
        ' Removed first so the update runs once for each call to Prepare.
        RemoveHandler webviewCtrl.DOMIsReadyEx, AddressOf DOMIsReadyEx
        ' The bookmark must still exist; the result is used without a check.
        Dim elem As Bookmark = App.Instance.m_bookmarksLogic.GetBookmarkById(m_id)
        elem.Domain = webviewCtrl.Domain
        elem.Save()
        ' Called after Save, so it sees the stored domain.
        App.Instance.m_bookmarksLogic.GetBookmarks()
    End Sub

    Private Sub LoadCompleted(ByVal sender As Object, ByVal e As EO.WebBrowser.LoadCompletedEventArgs)
        Dim elem As Bookmark = App.Instance.m_bookmarksLogic.GetBookmarkById(m_id)
        Dim ctrl As EO.WebBrowser.WebView = CType(sender, EO.WebBrowser.WebView)
    End Sub

End Class
