' Shows downloads in progress and the saved download history in two lists, and drives both from
' context menus, the keyboard and the mouse. Bind attaches the two collections. m_mainWindow must
' be set before history is changed, because removing, clearing and cancelling go through its
' m_downloadHistory and then write it, serialized, into the saved settings. Each menu's Opened
' handler enables or shows items based on the selected entry's state, and most click handlers act
' on every selected entry. Double-click and the Delete key reuse the history menu handlers.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports EO.WebBrowser
Imports System.IO

Partial Public Class DownloadsPane
    Inherits System.Windows.Controls.UserControl


    ''' <summary>
    ''' Gives access to the shared m_downloadHistory that the remove, clear and cancel handlers
    ''' change and save.
    ''' </summary>
    Public m_mainWindow As MainWindow

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The live list takes an ObservableCollection, so it follows added and removed downloads by
    ''' itself.
    ''' </summary>
    Public Sub Bind(ByVal downloads As ObservableCollection(Of DownloadItem), ByVal downloadhistory As Collections.ObjectModel.Collection(Of DownloadedItem))
        Me.lstDownloads.ItemsSource = downloads
        Me.lstDownloadhistory.ItemsSource = downloadhistory

    End Sub

    ''' <summary>
    ''' The menu follows the first selected download's state. For example, a Complete item enables
    ''' Open File but disables Cancel and Pause, while a Paused item enables both and shows
    ''' "Resume".
    ''' </summary>
    Private Sub ContextMenu_Opened(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If Me.lstDownloads.SelectedIndex >= 0 Then
            Dim info As DownloadItem = CType(Me.lstDownloads.SelectedItem, DownloadItem)
            Me.mnuOpenLocation.Visibility = Windows.Visibility.Visible
            Me.mnuOpenFile.IsEnabled = (info.State = DownloadState.Complete)
            Me.mnuCancel.IsEnabled = CType(IIf(info.State = DownloadState.Started OrElse info.State = DownloadState.Paused, True, False), Boolean)
            Me.mnuPauseResume.IsEnabled = CType(IIf(info.State = DownloadState.Started OrElse info.State = DownloadState.Paused, True, False), Boolean)
            Me.mnuPauseResume.Header = CType(IIf(info.State = DownloadState.Paused, "Resume", "Pause"), String)
            Me.mnuCopyURL.Visibility = Windows.Visibility.Visible
        Else
            ' With nothing selected, location and URL items are hidden rather than just disabled.
            Me.mnuOpenFile.IsEnabled = False
            Me.mnuOpenLocation.Visibility = Windows.Visibility.Collapsed
            Me.mnuCancel.IsEnabled = False
            Me.mnuCopyURL.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' History entries store their state as text, so only the exact string "Complete" enables
    ''' opening the file or its folder.
    ''' </summary>
    Private Sub HistoryContextMenu_Opened(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If Me.lstDownloadhistory.SelectedIndex >= 0 Then
            Dim info As DownloadedItem = CType(Me.lstDownloadhistory.SelectedItem, DownloadedItem)
            Me.mnuhOpenLocation.IsEnabled = info.State = "Complete"
            Me.mnuhOpenFile.IsEnabled = (info.State = "Complete")
            mnuhRemove.Visibility = Windows.Visibility.Visible
            Me.mnuhCopyURL.Visibility = Windows.Visibility.Visible
        Else
            Me.mnuhOpenFile.IsEnabled = False
            Me.mnuhOpenLocation.IsEnabled = False
            mnuhRemove.Visibility = Windows.Visibility.Collapsed
            Me.mnuhCopyURL.Visibility = Windows.Visibility.Collapsed
        End If
    End Sub

    Private Sub mnuOpenLocation_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        For Each obj As Object In Me.lstDownloads.SelectedItems
            Dim info As DownloadItem = CType(obj, DownloadItem)
            If info IsNot Nothing Then
                ' Open the folder that contains the file.
                System.Diagnostics.Process.Start(Path.GetDirectoryName(info.FullPath))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Toggles each selected download: a Paused one resumes, and any other state is paused.
    ''' </summary>
    Private Sub mnuPauseResume_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        For Each obj As Object In Me.lstDownloads.SelectedItems
            Dim info As DownloadItem = CType(obj, DownloadItem)
            If info IsNot Nothing Then
                If info.State = DownloadState.Paused Then
                    info.Resume()
                Else
                    info.Pause()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The history is saved again after each cancelled item, so the stored settings follow every
    ''' cancellation.
    ''' </summary>
    Private Sub mnuCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        For Each obj As Object In Me.lstDownloads.SelectedItems
            Dim info As DownloadItem = CType(obj, DownloadItem)
            If info IsNot Nothing Then
                info.Cancel()
                My.Settings.DownloadHistory = DownloadHistory.Serialize(m_mainWindow.m_downloadHistory)
                My.Settings.Save()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The selection is copied to a list first, so the removal loop does not run over a selection
    ''' that can change as entries leave the history.
    ''' </summary>
    Private Sub mnuhRemove_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim objects As New List(Of DownloadedItem)
        For Each obj As Object In Me.lstDownloadhistory.SelectedItems
            objects.Add(CType(obj, DownloadedItem))
        Next

        For Each d As DownloadedItem In objects
            m_mainWindow.m_downloadHistory.Remove(d)
            ' Writing settings inside the loop saves once per removed entry; the final state is
            ' the same as a single save at the end.
            My.Settings.DownloadHistory = DownloadHistory.Serialize(m_mainWindow.m_downloadHistory)
            My.Settings.Save()
        Next

    End Sub

    Private Sub mnuhOpenLocation_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        For Each obj As Object In Me.lstDownloadhistory.SelectedItems
            Dim info As DownloadedItem = CType(obj, DownloadedItem)
            If info IsNot Nothing Then
                ' Open the folder that contains the file.
                System.Diagnostics.Process.Start(Path.GetDirectoryName(info.FullPath))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Files that can no longer be found only produce a message. Errors from launching an existing
    ''' file are caught and ignored, so one failure does not stop the rest of the selection.
    ''' </summary>
    Private Sub mnuhOpenFile_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        For Each obj As Object In Me.lstDownloadhistory.SelectedItems
            Dim info As DownloadedItem = CType(obj, DownloadedItem)
            If info IsNot Nothing Then
                If File.Exists(info.FullPath) Then
                    Try
                        System.Diagnostics.Process.Start(info.FullPath)
                    Catch ex As Exception
                    End Try

                Else
                    MessageBox.Show(Path.GetFileName(info.FullPath) + " file has been deleted from the saved location.", App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
                End If
            End If
        Next
    End Sub

    Private Sub mnuOpenFile_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        For Each obj As Object In Me.lstDownloads.SelectedItems
            Dim info As DownloadItem = CType(obj, DownloadItem)

            If File.Exists(info.FullPath) Then
                Try
                    System.Diagnostics.Process.Start(info.FullPath)
                Catch ex As Exception
                End Try
            Else
                MessageBox.Show(Path.GetFileName(info.FullPath) + " file has been deleted from the saved location.")
            End If

        Next
    End Sub

    ''' <summary>
    ''' Passes Nothing for both arguments, which is fine because the handler reads only the current
    ''' selection.
    ''' </summary>
    Private Sub lstDownloadhistory_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Me.mnuhOpenFile_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Joins the URLs of all selected entries with CR LF between them. Two entries give "a" CR LF
    ''' "b" with no trailing break, and no selection puts an empty string on the clipboard.
    ''' </summary>
    Private Sub mnuhCopyURL_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim urllist As String = String.Empty
        For Each obj As Object In Me.lstDownloadhistory.SelectedItems
            Dim info As DownloadedItem = CType(obj, DownloadedItem)
            urllist = urllist & IIf(urllist.Length > 0, ControlChars.CrLf, "") & info.Url.ToString
        Next
        Clipboard.SetDataObject(urllist)
    End Sub
    Private Sub mnuhClearHistory_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' The in-memory history is emptied, its list refreshed, and the saved settings get an
        ' empty history.
        m_mainWindow.m_downloadHistory.Clear()
        ' Makes the list re-read its source so the emptied history shows at once.
        Me.lstDownloadhistory.Items.Refresh()
        ' A new, empty DownloadHistory is serialized instead of the cleared one; both store no
        ' entries.
        My.Settings.DownloadHistory = DownloadHistory.Serialize(New DownloadHistory)
        My.Settings.Save()
    End Sub
    Private Sub mnuCopyURL_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Copies only the single SelectedItem's URL, unlike the history version, which joins every
        ' selected URL.
        Dim info As DownloadItem = CType(Me.lstDownloads.SelectedItem, DownloadItem)
        Clipboard.SetDataObject(info.Url)
    End Sub

    Private Sub lstDownloadhistory_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Delete removes entries only when history entries are selected and the user confirms with
    ''' Yes.
    ''' </summary>
    Private Sub lstDownloadhistory_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If Me.lstDownloadhistory.SelectedItems.Count > 0 Then
            If e.Key = Input.Key.Delete Then
                If MessageBox.Show("Remove from Download History?", "Download History", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    mnuhRemove_Click(Nothing, Nothing)
                End If
            End If
        End If

    End Sub

    Private Sub lstDownloads_LayoutUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDownloads.LayoutUpdated
        ' The history list is hidden only while there are current downloads and no history. In
        ' every other case, including both lists empty, it stays visible.
        If (Me.lstDownloads.HasItems And Not Me.lstDownloadhistory.HasItems) Then
            Me.lstDownloadhistory.Visibility = Windows.Visibility.Collapsed
        Else
            Me.lstDownloadhistory.Visibility = Windows.Visibility.Visible
        End If

    End Sub
End Class
