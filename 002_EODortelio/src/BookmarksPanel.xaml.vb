' BookmarkDragParam is the payload for dragging a bookmark: its id and grid row and column, stored
' under the TypeName format key.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports EO.Base
Imports EO.Pdf
Imports EO.WebBrowser
Imports Microsoft.Win32

''' <summary>
''' Data for drag-n-drop purpose 
''' </summary>
''' <remarks></remarks>
Public Class BookmarkDragParam
    Public Const TypeName As String = "BookmarkDragParam"
    Public ID As Integer = 0
    Public RowIndex As Integer = 0
    Public ColIndex As Integer = 0
End Class
