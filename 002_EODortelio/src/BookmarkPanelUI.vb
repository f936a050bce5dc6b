' Wires drag-and-drop onto a bookmark StackPanel: the constructor subscribes its DragEnter and
' Drop events, and Finalize unsubscribes them and forgets the registered OneBookmarkUI items. A
' drop finds the bookmark element under the pointer and passes the dragged and target IDs to the
' application-wide bookmark logic, which reorders, saves and signals the change.
Imports System.Windows
Imports System.Windows.Controls
Public Class BookmarkPanelUI

#Region "Class Members"
    Private m_window As MainWindow

    Private m_panel As StackPanel = Nothing
    Private m_isDown = False
    Private m_isDragging = False
    Private m_bookmarksUI As New List(Of OneBookmarkUI)
#End Region


#Region "Construction"
    Public Sub New(ByVal window As MainWindow, ByVal panel As StackPanel)
        m_window = window
        m_panel = panel
        AttachEventsToPanel()
    End Sub


    Public Sub Finalize()
        RemoveEventsFromPanel()
        m_bookmarksUI.Clear()
    End Sub
#End Region


#Region "Private Methods"
    Private Sub AttachEventsToPanel()
        AddHandler m_panel.DragEnter, AddressOf PanelDragEnter
        AddHandler m_panel.Drop, AddressOf PanelDrop
    End Sub


    Private Sub RemoveEventsFromPanel()
        RemoveHandler m_panel.DragEnter, AddressOf PanelDragEnter
        RemoveHandler m_panel.Drop, AddressOf PanelDrop
    End Sub


#Region "Drag events"
    Private Sub PanelDragEnter(sender As Object, e As DragEventArgs)
        ' A drag is accepted as a move only when it carries a "BookmarkDragParam" payload and the
        ' event's Source is not the panel itself; anything else shows the no-drop effect.
        If (Not e.Data.GetDataPresent("BookmarkDragParam")) Or sender.Equals(e.Source) Then
            e.Effects = DragDropEffects.None
        Else
            e.Effects = DragDropEffects.Move
        End If
    End Sub


    Private Sub PanelDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim param As BookmarkDragParam = DirectCast(e.Data.GetData("BookmarkDragParam"), BookmarkDragParam)
        Dim p As Point = e.GetPosition(sender)
        Dim panel As StackPanel = sender
        Dim found As Boolean = False
        Dim foundID As Integer = -1
        ' Scans each Border's inner StackPanel children in order and takes the first one whose
        ' right edge, in window coordinates, is at or to the right of the drop point's X; only the
        ' horizontal position is compared, and the element's name yields the target ID. Each child
        ' is expected to be a Border wrapping a StackPanel.
        For Each elem As UIElement In panel.Children
            Dim b As Border = elem
            Dim p0 As StackPanel = b.Child
            For Each txt In p0.Children
                Dim topLeft As Point = UI.GetCtrlTopLeftPoint(m_window, sender)
                Dim txtTopLeft As Point = UI.GetCtrlTopLeftPoint(m_window, txt)
                Dim w As Double = CType(txt, FrameworkElement).ActualWidth
                If p.X + topLeft.X <= txtTopLeft.X + w Then
                    foundID = BookmarksPanelLogic.GetIDFromName(CType(txt, FrameworkElement).Name)
                    found = True
                    Exit For
                End If
            Next
            If found Then
                Exit For
            End If
        Next

        ' If no element matched, foundID is still -1, and MoveBookmark then sends the dragged
        ' bookmark to the last place.
        App.Instance.m_bookmarksLogic.MoveBookmark(param.ID, foundID)

    End Sub


    Private Sub DragFinished(ByVal cancelled As Boolean)

    End Sub

    Private Sub DragMoved()
    End Sub


    Private Sub DragStarted()
        m_isDragging = True
    End Sub


    Public Sub AddOneBookmark(ByVal b As OneBookmarkUI)
        m_bookmarksUI.Add(b)
    End Sub

#End Region

#End Region

End Class
