' Builds and drives the on-screen element for one bookmark: a rounded border holding a horizontal
' panel with the domain icon and a shortened description. The image and the text block each get
' their own context menu and the same mouse handlers. The bookmark id lives only in the element
' names, such as "txtBookmark" plus Idx. OpenUrl, EditBookmark and DeleteBookmark parse it back
' out and look the bookmark up in App.Instance.m_bookmarksLogic.Bookmarks. A left click opens the
' URL in whichever window owns the element, while moving with the left button held starts a drag
' carrying a BookmarkDragParam.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Xml.Serialization

''' <summary>
''' This class is used for displaying/working one bookmark on screen
''' </summary>
''' <remarks></remarks>
Public Class OneBookmarkUI
    ''' <summary>
    ''' Border in which image and description are being put 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_border As Border = Nothing

    ''' <summary>
    ''' Textblock with boomark name
    ''' </summary>
    ''' <remarks></remarks>
    Private m_textBlock As TextBlock

    ''' <summary>
    ''' Image with icon
    ''' </summary>
    ''' <remarks></remarks>
    Private m_image As Image

    ''' <summary>
    ''' Window on which all is displaying 
    ''' </summary>
    ''' <remarks></remarks>
    Private m_window As Window

    ''' <summary>
    ''' Use pin menu for bookmark or not
    ''' </summary>
    ''' <remarks></remarks>
    Private m_usePinMenu As Object = False

    ''' <summary>
    ''' Return internal border object with image and description text
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>For adding  this object to visual tree</remarks>
    Public ReadOnly Property Border() As Border
        Get
            ' Callers add this border to their visual tree; the image and text block inside it are
            ' reached only through it.
            Return m_border
        End Get
    End Property

    ''' <summary>
    ''' Create UI object because of bookmark
    ''' </summary>
    ''' <param name="window"></param>
    ''' <param name="bookmark"></param>
    ''' <param name="usePinMenu"></param>
    ''' <param name="firstElem"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal window As Window, ByVal bookmark As Bookmark, ByVal usePinMenu As Boolean, Optional ByVal firstElem As Boolean = False)
        m_window = window
        m_usePinMenu = usePinMenu
        ' The UI must exist before handlers are attached, because AttachEventsToControl works on
        ' m_textBlock and m_image created here.
        CreateBookmarkUI(bookmark, firstElem)
        AttachEventsToControl(m_textBlock)
        AttachEventsToControl(m_image)
    End Sub

    ''' <summary>
    ''' Release events
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Finalize()
        ' Removes the three mouse handlers attached in the constructor; the context menus stay
        ' assigned to the controls.
        DetachEvents(m_textBlock)
        DetachEvents(m_image)
    End Sub

    ''' <summary>
    ''' Create in-depth UI for bookmark
    ''' </summary>
    ''' <param name="bookmark"></param>
    ''' <param name="firstElem"></param>
    ''' <remarks></remarks>
    Private Sub CreateBookmarkUI(ByVal bookmark As Bookmark, ByVal firstElem As Boolean)
        m_border = New Border()
        m_border.BorderThickness = New Thickness(1)
        m_border.BorderBrush = Brushes.LightGray
        Dim ftr As Double = 5
        ' Only the first element in a row gets a zero left margin, so the bar starts flush; every
        ' other element is spaced 5 from its neighbour.
        If firstElem = True Then
            ftr = 0
        End If
        m_border.Margin = New Thickness(ftr, 0, 5, 0)
        m_border.CornerRadius = New CornerRadius(4)

        m_image = New Image()
        ' Every name ends in bookmark.Idx, and the id-reading methods below depend on that suffix
        ' being a plain integer.
        m_image.Name = "imgBookmark" + bookmark.Idx.ToString()
        Dim iconIndicator As clsIconIndicator = New clsIconIndicator()
        iconIndicator.Domain = bookmark.Domain
        m_image.Source = iconIndicator.GetDomainIcon()
        m_image.MaxWidth = 16
        m_image.MaxHeight = 16
        m_image.Cursor = Cursors.Hand
        m_textBlock = New TextBlock()
        m_textBlock.Name = "txtBookmark" + bookmark.Idx.ToString()
        m_textBlock.Text = bookmark.Description
        ' Descriptions of three characters or fewer are replaced by the URL. With a description of
        ' "Go" and a 30-character URL, the URL is shown and then cut to its first 20 characters by
        ' the check below.
        If m_textBlock.Text.Length <= 3 Then
            m_textBlock.Text = bookmark.Url
        End If
        Dim bookmarkTip As ToolTip = New ToolTip()
        ' The tooltip is built before truncation, so it always shows the full description and URL
        ' on two lines separated by CR LF.
        bookmarkTip.Content = bookmark.Description + "" + Chr(13) + Chr(10) + bookmark.Url
        m_textBlock.ToolTip = bookmarkTip
        If m_textBlock.Text.Length > 20 Then
            m_textBlock.Text = m_textBlock.Text.Substring(0, 20)
        End If
        m_image.ToolTip = bookmarkTip
        Dim clr As New Color()
        clr.R = 96
        clr.G = 96
        clr.B = 96
        clr.A = 255
        m_textBlock.Foreground = New SolidColorBrush(clr)
        m_textBlock.VerticalAlignment = Windows.VerticalAlignment.Center
        m_textBlock.Cursor = Cursors.Hand
        m_textBlock.Margin = New Thickness(5, 0, 0, 0)
        Dim sp As New StackPanel()
        sp.Name = "pnlBookmakr" + bookmark.Idx.ToString()
        sp.Orientation = Orientation.Horizontal
        sp.Children.Add(m_image)
        sp.Children.Add(m_textBlock)
        sp.Margin = New Thickness(5, 2, 5, 2)
        m_border.Child = sp
    End Sub

    Private Sub AttachEventsToControl(ByVal ctrl As FrameworkElement)
        ' Attaches mouse handlers and a context menu to one control. It runs for both the image
        ' and the text block, so each control gets its own separate ContextMenu instance.
        ctrl.AllowDrop = True

        AddHandler ctrl.PreviewMouseLeftButtonUp, AddressOf ControlMouseLeftButtonUp
        AddHandler ctrl.MouseRightButtonUp, AddressOf ControlMouseRightButtonUp
        AddHandler ctrl.PreviewMouseMove, AddressOf ControlPreviewMouseMove
        CreateContextMenu(ctrl)
    End Sub


    Private Sub DetachEvents(ByVal ctrl As FrameworkElement)
        RemoveHandler ctrl.PreviewMouseLeftButtonUp, AddressOf ControlMouseLeftButtonUp
        RemoveHandler ctrl.MouseRightButtonUp, AddressOf ControlMouseRightButtonUp
        RemoveHandler ctrl.PreviewMouseMove, AddressOf ControlPreviewMouseMove
    End Sub

    Private Sub CreateContextMenu(ByVal ctrl As FrameworkElement)
        Dim menu As ContextMenu = New ContextMenu()
        Dim item As MenuItem
        ' The pin item is added only when the constructor received True; Open, Edit and Delete are
        ' always present, in that order.
        If (m_usePinMenu) Then
            item = New MenuItem()
            item.Header = "Pin to the Bookmark Bar"
            AddHandler item.Click, AddressOf MenuItemPin
            menu.Items.Add(item)
        End If
        item = New MenuItem()
        item.Header = "Open"
        AddHandler item.Click, AddressOf MenuItemOpen
        menu.Items.Add(item)
        item = New MenuItem()
        item.Header = "Edit"
        AddHandler item.Click, AddressOf MenuItemEdit
        menu.Items.Add(item)
        item = New MenuItem()
        item.Header = "Delete"
        AddHandler item.Click, AddressOf MenuItemDelete
        menu.Items.Add(item)
        ctrl.ContextMenu = menu
    End Sub

    Private Sub ControlMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

    End Sub

    Private Sub ControlMouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Runs on the preview button-up, so a plain click opens the bookmark; a drag is started
        ' instead from the mouse-move handler while the button is still held.
        OpenUrl()
    End Sub

    Private Sub ControlPreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            ' Starts a drag while the left button is held. The id comes from the sender's name,
            ' which is "imgBookmark" or "txtBookmark" plus Idx depending on which control was
            ' grabbed.
            Dim draggedItem As FrameworkElement = sender
            Dim param As BookmarkDragParam = New BookmarkDragParam()
            param.ID = BookmarksPanelLogic.GetIDFromName(CType(sender, FrameworkElement).Name)
            For Each bk In App.Instance.m_bookmarksLogic.Bookmarks
                ' The grid position is copied from the matching bookmark; if none matches,
                ' RowIndex and ColIndex stay 0.
                If bk.Idx = param.ID Then
                    param.RowIndex = bk.GridRowIndex
                    param.ColIndex = bk.GridColIndex
                    Exit For
                End If
            Next

            Dim data As New DataObject(BookmarkDragParam.TypeName, param)
            ' DoDragDrop does not return until the drag ends, and the data is stored under
            ' TypeName so drop targets can ask for that format.
            DragDrop.DoDragDrop(sender, data, DragDropEffects.Move)
        End If
    End Sub

    Private Sub ControlMouseRightButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Opens the menu explicitly on right button release rather than relying on default context
        ' menu handling.
        CType(sender, FrameworkElement).ContextMenu.IsOpen = True
    End Sub

    Private Sub MenuItemDelete(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        DeleteBookmark()
    End Sub

    Private Sub MenuItemEdit(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        EditBookmark()
    End Sub

    Private Sub MenuItemOpen(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenUrl()
    End Sub

    Private Sub MenuItemPin(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Pins by passing this bookmark's id and the Idx of the first entry in Bookmarks to
        ' MoveBookmark.
        Dim elem As Bookmark = App.Instance.m_bookmarksLogic.Bookmarks(0)
        Dim id As Integer = BookmarksPanelLogic.GetIDFromName(m_textBlock.Name)
        App.Instance.m_bookmarksLogic.MoveBookmark(id, CInt(elem.Idx))
    End Sub

    ''' <summary>
    ''' Detele current bookmark
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeleteBookmark()
        Dim bookmakrID As Integer = 0
        ' The id is parsed from the text block name. The prefix always matches because
        ' CreateBookmarkUI builds the name, so the check only guards against a renamed control.
        If (m_textBlock.Name.StartsWith("txtBookmark")) Then
            Dim bookmakrIDStr As String = m_textBlock.Name.Substring("txtBookmark".Length())
            bookmakrID = Integer.Parse(bookmakrIDStr)
            App.Instance.m_bookmarksLogic.DeteleBookmark(bookmakrID)
        End If
    End Sub

    ''' <summary>
    ''' Edit current bookmark
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EditBookmark()
        Dim bookmakrID As Integer = 0
        If (m_textBlock.Name.StartsWith("txtBookmark")) Then
            Dim bookmakrIDStr As String = m_textBlock.Name.Substring("txtBookmark".Length())
            bookmakrID = Integer.Parse(bookmakrIDStr)
        End If
        Dim url As String = ""
        Dim desc As String = ""
        For Each bk In App.Instance.m_bookmarksLogic.Bookmarks
            If (bk.Idx = bookmakrID) Then
                url = bk.Url
                desc = bk.Description
                Exit For
            End If
        Next
        ' An empty url means no bookmark with this id was found, and then no dialog opens. The
        ' edit window is modal and owned by m_window.
        If url <> "" Then
            Dim urlWnd As EditBookmarkWindow = New EditBookmarkWindow(desc, url)
            urlWnd.Owner = m_window
            urlWnd.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Open URL
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OpenUrl()
        Dim bookmakrID As Integer = 0
        If (m_textBlock.Name.StartsWith("txtBookmark")) Then
            Dim bookmakrIDStr As String = m_textBlock.Name.Substring("txtBookmark".Length())
            bookmakrID = Integer.Parse(bookmakrIDStr)
        End If
        Dim url As String = ""
        For Each bk In App.Instance.m_bookmarksLogic.Bookmarks
            If (bk.Idx = bookmakrID) Then
                url = bk.Url
                Exit For
            End If
        Next
        If url <> "" Then
            Dim t As Type = m_window.GetType()
            ' Dispatch uses the exact runtime type of the owning window, so a window of any other
            ' type, including a derived one, opens nothing.
            If t.Equals(GetType(MainWindow)) Then
                Call CType(m_window, MainWindow).AddTabFromBookmark(url, bookmakrID)
            ElseIf t.Equals(GetType(BookmarksWindow)) Then
                Call CType(m_window, BookmarksWindow).OpenBookmark(url, bookmakrID)
            End If
        End If
    End Sub

End Class
