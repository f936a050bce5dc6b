' Lists saved tab groups from the database in a single tool window owned by the main window, and
' lets the user load, rename, delete, create, import or mark a group as home. BindLoadConfig
' rebuilds the list view through DBHandler, with sponsored groups first and highlighted, then
' regular configurations, and every action that changes stored groups calls it again. Loading
' hands the selected SavedGroup and its tabs to the owner's LoadConfig. The window is opened
' through Instance, and its Owner must be a MainWindow because several handlers cast it.
Imports System.Collections.ObjectModel
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class LoadConfiguration

    ''' <summary>
    ''' Collection behind the list. AddRegularConfigurationsToList overwrites what
    ''' AddSponsoredGroupsToList stored here, so after BindLoadConfig it holds the regular
    ''' configurations, and those are what TextBox_KeyUp filters.
    ''' </summary>
    Dim tmpItems As ObservableCollection(Of SavedGroup)
    ''' <summary>
    ''' Group most recently passed to the owner. LoadConfig compares against it by reference to skip
    ''' reloading the same instance.
    ''' </summary>
    Dim mLastLoadSavedGroup As SavedGroup

    Private Shared m_Instance As LoadConfiguration
    ''' <summary>
    ''' Returns the one open window, creating it on first use or after LoadConfiguration_Closed
    ''' clears m_Instance. It is placed 100 below the owner's top, with its right edge 100 inside
    ''' the owner's right edge: an owner with Left 200 and Width 1000 and a window with Width 300
    ''' gives Left 200+1000-300-100 = 800. Later calls only show and focus the existing window
    ''' without moving it.
    ''' </summary>
    Shared Function Instance(ByRef pOwner As Window) As LoadConfiguration
        If m_Instance Is Nothing Then
            m_Instance = New LoadConfiguration
            m_Instance.Top = pOwner.Top + 100
            m_Instance.Left = pOwner.Left + pOwner.Width - m_Instance.Width - 100
            m_Instance.ShowInTaskbar = False
            m_Instance.Owner = pOwner
        End If
        m_Instance.Show()
        m_Instance.Focus()
        Return m_Instance
    End Function

    Public Sub AddSponsoredGroupsToList(tmpDB As DBHandler)
        Dim err As Exception = Nothing
        ' Errors come back through err rather than as exceptions. The message is shown, and
        ' whatever collection was returned is still listed.
        tmpItems = tmpDB.LoadSponsoredGroups(err)
        If err IsNot Nothing Then
            MessageBox.Show(err.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
        End If
        For i As Int32 = 0 To tmpItems.Count - 1
            Dim newitem As New ListViewItem
            ' A pale yellow background sets sponsored groups apart from regular ones, which keep
            ' the default background.
            newitem.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 204))
            Dim tmpInd As Int32 = lstConfig.Items.Add(newitem)
            ' Each row carries the SavedGroup itself as Content. The other handlers read it back
            ' through SelectedItem.Content.
            lstConfig.Items(tmpInd).Content = tmpItems.Item(i)
        Next
    End Sub

    Public Sub AddRegularConfigurationsToList(tmpDB As DBHandler)
        Dim err As Exception = Nothing
        tmpItems = tmpDB.LoadConfig(err)
        If err IsNot Nothing Then
            MessageBox.Show(err.Message)
        End If

        For i As Int32 = 0 To tmpItems.Count - 1
            Dim newitem As New ListViewItem
            Dim tmpInd As Int32 = lstConfig.Items.Add(newitem)
            lstConfig.Items(tmpInd).Content = tmpItems.Item(i)
        Next

    End Sub

    Private Sub BindLoadConfig()
        Dim tmpDB As New DBHandler

        ' Clearing first keeps repeated rebinds after save, delete or home changes from
        ' duplicating rows. Sponsored groups are added before regular ones, so they stay at the
        ' top.
        lstConfig.Items.Clear()

        AddSponsoredGroupsToList(tmpDB)

        AddRegularConfigurationsToList(tmpDB)

    End Sub

    ''' <summary>
    ''' Opens the save dialog modally, with an empty name for a new group or the current name for a
    ''' rename, then rebinds once it closes so the change shows. The dialog gets this window's
    ''' owner, not this window.
    ''' </summary>
    Private Sub ShowSaveConfig(ByVal pGroupName As String)
        Dim newWindow As New SaveConfiguration(pGroupName)
        newWindow.Top = Me.Top + 100
        newWindow.Left = Me.Left + Me.Width - newWindow.Width - 100
        newWindow.ShowInTaskbar = False
        newWindow.Owner = Me.Owner
        newWindow.ShowDialog()
        BindLoadConfig()
    End Sub

    Private Sub DeleteConfig()
        Dim tmpDB As New DBHandler
        Dim err As Exception = Nothing
        ' Content is read late-bound as a SavedGroup. Callers check that an item is selected
        ' before calling.
        Dim cSavedGroup As SavedGroup = lstConfig.SelectedItem.Content
        Dim tRes As Int16 = tmpDB.DeleteConfig(cSavedGroup.GroupName, err)
        ' A positive count from DeleteConfig means a stored row was removed. Zero leaves the list
        ' as it is, and any error is reported below in either case.
        If tRes > 0 Then
            Dim tInd As Int16 = lstConfig.SelectedIndex
            tmpItems.Remove(cSavedGroup)
            ' When the selected row was the last one, the index steps back by one so it does not
            ' point past the end.
            If lstConfig.Items.Count <= tInd Then
                tInd = tInd - 1
            End If
            lstConfig.SelectedIndex = tInd
            BindLoadConfig()
            Win32API.MessageBoxTimeOut(IntPtr.Zero, "Group [" & cSavedGroup.GroupName.Trim & "] Deleted.", "Configuration", 64, 0, 1000)
        End If
        If err IsNot Nothing Then
            MessageBox.Show(err.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
        End If
    End Sub

    Private Sub LoadConfig()
        ' Sponsored groups read their tabs through LoadTabsForSponsoredGroup and others through
        ' LoadTabs. The owner's LoadConfig is called even when err is set, and the error is shown
        ' afterwards.
        If lstConfig.SelectedItem Is Nothing Then
            Exit Sub
        End If

        Dim tmpDB As New DBHandler
        Dim err As Exception = Nothing
        Dim tmpSavedGroup As SavedGroup = lstConfig.SelectedItem.Content
        ' Don't load the saved group if it's the same group as last loaded
        If tmpSavedGroup Is mLastLoadSavedGroup Then
            Exit Sub
        Else
            ' Recorded before the tabs are loaded, so a failed load still counts as done for that
            ' instance.
            mLastLoadSavedGroup = tmpSavedGroup
        End If

        If tmpSavedGroup IsNot Nothing Then
            Dim tmpSavedTabs As Collection(Of SavedTab) = Nothing
            If tmpSavedGroup.IsSponsoredGroup Then
                tmpSavedTabs = tmpDB.LoadTabsForSponsoredGroup(tmpSavedGroup.GroupName, err)
            Else
                tmpSavedTabs = tmpDB.LoadTabs(tmpSavedGroup.GroupName, err)
            End If
            CType(Owner, MainWindow).LoadConfig(tmpSavedGroup, tmpSavedTabs, False)
            If err IsNot Nothing Then
                MessageBox.Show(err.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End If
    End Sub

    Private Sub ContextMenu_Opened(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Sponsored groups can be loaded but not renamed or deleted. New group is only re-enabled
        ' in the no-selection branch, and with a selection it keeps whatever state it had.
        If lstConfig.SelectedItem IsNot Nothing Then
            mnuLoad.IsEnabled = lstConfig.SelectedItem IsNot Nothing
            ' And evaluates both sides. That works here because this branch already has a
            ' selection.
            mnuRename.IsEnabled = lstConfig.SelectedItem IsNot Nothing And Not lstConfig.SelectedItem.Content.IsSponsoredGroup
            mnuDelete.IsEnabled = lstConfig.SelectedItem IsNot Nothing And Not lstConfig.SelectedItem.Content.IsSponsoredGroup
        Else
            mnuLoad.IsEnabled = False
            mnuNewGroup.IsEnabled = True
            mnuRename.IsEnabled = False
            mnuDelete.IsEnabled = False
        End If

    End Sub

    Private Sub mnuLoad_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        LoadConfig()
    End Sub

    Private Sub mnuMakeHomeGroup_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If lstConfig.SelectedItem Is Nothing Then
            Exit Sub
        End If
        MakeHomeGroup()
    End Sub

    Private Sub MakeHomeGroup()
        Dim err As Exception = Nothing
        Dim tmpDB As New DBHandler

        ' A result of one or more counts as success. The list is rebuilt afterwards whatever the
        ' outcome.
        Dim tRes As Int32 = tmpDB.MakeHomeGroup(lstConfig.SelectedItem.Content.GroupName, err)
        If tRes >= 1 Then
            MessageBox.Show("Group [" & lstConfig.SelectedItem.Content.GroupName & "] is set as Home Group.", "Update configuration", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
        If err IsNot Nothing Then
            MessageBox.Show(err.Message, App.Name, MessageBoxButton.OK, MessageBoxImage.Error)
        End If
        BindLoadConfig()
    End Sub

    Private Sub mnuRename_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If lstConfig.SelectedItem Is Nothing Then
            Exit Sub
        End If
        ShowSaveConfig(lstConfig.SelectedItem.Content.GroupName)
    End Sub

    Private Sub mnuDelete_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If lstConfig.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If MessageBox.Show("Delete configuration [" & lstConfig.SelectedItem.Content.GroupName.Trim & "]?", "Action Validation", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
            DeleteConfig()
        End If
    End Sub

    Private Sub TextBox_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ' Rebuilds the list from tmpItems, keeping groups whose name contains the typed text,
        ' ignoring case, and empty text matches every group. Because the list is cleared first,
        ' tNum equals the index Add returns. Filtering on "web" against "Web Tools" and "News"
        ' keeps only "Web Tools", at index 0.
        Dim tNum As Int32 = 0
        lstConfig.Items.Clear()
        Dim maxInd As Int32 = tmpItems.Count - 1
        For i As Int32 = 0 To maxInd
            If tmpItems.Item(i).GroupName.ToLower.Contains(sender.Text.ToString.ToLower) Then
                Dim newitem As New ListViewItem
                Dim tmpIndActual As Int32 = lstConfig.Items.Add(newitem)
                lstConfig.Items(tNum).Content = tmpItems.Item(i)
                tNum = tNum + 1
            End If
        Next
    End Sub

    Private Sub mnuNewGroup_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ShowSaveConfig(String.Empty)
    End Sub

    Private Sub lstConfig_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ' The Delete key goes through the same confirmation as the menu item. The handler ignores
        ' its arguments, so Nothing is passed for both.
        If e.Key = Input.Key.Delete AndAlso lstConfig.SelectedItem IsNot Nothing AndAlso Not lstConfig.SelectedItem.Content.IsSponsoredGroup Then
            mnuDelete_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub LoadConfiguration_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        CType(Owner, MainWindow).m_isConfigLoading = False
    End Sub

    Private Sub btnImport_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Import replaces the owner's current configuration. When ImportFromFile returns True, the
        ' imported group and tabs go to the owner's LoadConfig the same way a list selection does.
        If MessageBox.Show("Current configuration and all open tabs will be closed. Continue?", "Action Validation", MessageBoxButton.YesNo, MessageBoxImage.Warning) = MessageBoxResult.Yes Then
            Dim con As New Configuration
            Dim pParent As MainWindow = CType(Owner, MainWindow)
            con.BrowserWindow = CType(Owner, MainWindow)
            If con.ImportFromFile Then
                pParent.LoadConfig(con.ImportedSavedGroup, con.ImportedSavedTabList, False)
            End If
        End If
    End Sub

    Private Sub LoadConfiguration_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        BindLoadConfig()
    End Sub

    Private Sub LoadConfiguration_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        ' Clearing the shared reference lets the next Instance call create a new window instead of
        ' showing a closed one.
        m_Instance = Nothing
    End Sub

    Private Sub lstConfig_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' A single left click loads the group. Repeated clicks on the same group are skipped by
        ' LoadConfig.
        LoadConfig()
    End Sub

End Class
