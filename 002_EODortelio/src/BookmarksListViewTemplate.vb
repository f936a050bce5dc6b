' Plain data holder grouping a bookmark's numeric ID, icon image, description text and URL.
Imports System.Windows.Media

Public Class BookmarksListViewTemplate
    Public Property ID() As Integer
    Public Property Icon() As ImageSource
    Public Property Description() As String
    Public Property Url() As String
End Class
