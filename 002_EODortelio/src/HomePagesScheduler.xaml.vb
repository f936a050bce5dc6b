' A modal WPF window for planning home pages across a week grid of seven days by eight three-hour
' slots. Three source lists are filled through OleDb commands from DBHandler: configurations from
' tblGroup, favorites, and visited sites. The user drags an entry onto a single cell, or onto a
' day, hour or corner header label to fill many cells at once. At the start of a drag the source
' is recorded as "<table>:<ID>" in the shared field sDragSource. A drop writes the shown text into
' a cell's Text and that source into its Tag. Loaded builds the grid and reads HomePagesSchedule
' into it, and SaveGrid rewrites the whole table from the cells.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class HomePagesScheduler
    Inherits System.Windows.Window

    ''' <summary>
    ''' Source of the item being dragged, as "&lt;table&gt;:&lt;ID&gt;" (for example "tblGroup:7").
    ''' It is set when a list drag starts, because the DataObject carries only the display text. The
    ''' drop handlers copy it into the target cell's Tag and then clear it.
    ''' </summary>
    Dim sDragSource As String
    Dim boModified As Boolean
    ''' <summary>
    ''' Set True after DoDragDrop returns and set back to False by a cell drop. While it is True, a
    ''' cell that loses focus has its background reset to white.
    ''' </summary>
    Dim boDragStarted As Boolean = False
    ''' <summary>
    ''' Schedule cells indexed 1 to 80, with index 0 unused. The index is k = (row - 1) * 10 +
    ''' column over 8 rows of 10 columns. Row 1 holds the corner and hour headers, rows 2 to 8 are
    ''' Monday to Sunday, and column 10 (k = 10, 20 … 80) is hidden.
    ''' </summary>
    Dim grd() As TextBox
    ''' <summary>
    ''' Header labels stored at the same index k as the header cell they cover. Only indexes 1 to 9
    ''' and 11, 21 … 71 are filled and the rest stay Nothing, so any loop over lbl must cope with
    ''' null entries.
    ''' </summary>
    Dim lbl() As Label


    ''' <summary>
    ''' Entry type for the three source list boxes, holding an ID, the shown text and a number
    ''' exposed as ItemData. ToString returns the text, so the ListBox shows it. ItemData holds the
    ''' visit count for visited sites sorted by count, the GroupID for groups, and 0 otherwise.
    ''' </summary>
    Private Class HomePagesSchedulerListViewsItemTemplate
        Private iID As Integer
        Private sName As String
        Private iQuantity As Integer

        ' Constructors
        Public Sub New()
            iID = 0
            sName = ""
            iQuantity = 0
        End Sub

        Public Sub New(ByVal id As Integer, ByVal Name As String, Optional ByVal Quantity As Integer = 0)
            iID = id
            sName = Name
            iQuantity = Quantity
        End Sub

        ' Properties
        Public Property ID() As Integer
            Get
                ID = iID
            End Get
            Set(ByVal Value As Integer)
                iID = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Name = sName
            End Get
            Set(ByVal Value As String)
                sName = Value
            End Set
        End Property

        Public Property ItemData() As Integer
            Get
                ItemData = iQuantity
            End Get
            Set(ByVal Value As Integer)
                iQuantity = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ToString = sName
        End Function
    End Class

    ''' <summary>
    ''' Reloads lstFavorites with up to 100 Favorites rows whose Val(Zoom) is 0 or more. Rows are
    ''' ordered by the checked sort option and show the Description or Address column. It returns
    ''' without touching the list if an option button does not exist yet or no sort option produced
    ''' a query.
    ''' </summary>
    Friend Sub Favorites_RefreshList()
        Dim sSQL As String
        Dim DBConnectionString As String
        Dim rs As OleDbDataReader
        Dim testLB As Label
        Dim nNewItemNumber As Integer

        If optSortByName Is Nothing Or optAddress Is Nothing Or optQuantity Is Nothing Or optLastVisitDate Is Nothing Then Exit Sub

        Dim ex As Exception = Nothing
        Dim cmd As OleDbCommand = DBHandler.GetCommand(ex)

        sSQL = ""
        ' The checks run in order and a later match overwrites sSQL. So a checked quantity or
        ' last-visit option wins over the name sort, and the name sort takes its key from the
        ' display option.
        If optSortByName.IsChecked = True And optAddress.IsChecked = True Then
            sSQL = "SELECT TOP 100 [ID], [Address], [Description], [LastAccessed] FROM [Favorites] " & _
            "WHERE Val([Zoom]) >= 0 ORDER BY [Address] ASC "
        End If
        If optSortByName.IsChecked = True And optDescription.IsChecked = True Then
            sSQL = "SELECT TOP 100 [ID], [Address], [Description], [LastAccessed] FROM [Favorites] " & _
            "WHERE Val([Zoom]) >= 0 ORDER BY [Description] ASC"
        End If
        If optQuantity.IsChecked = True Then
            sSQL = "SELECT TOP 100 [ID], [Address], [Description], [LastAccessed] FROM [Favorites] " & _
             "WHERE Val([Zoom]) >= 0 ORDER BY [Qty] DESC"
        End If
        If optLastVisitDate.IsChecked = True Then
            sSQL = "SELECT TOP 100 [ID], [Address], [Description], [LastAccessed] FROM [Favorites] " & _
             "WHERE Val([Zoom]) >= 0 ORDER BY [LastAccessed] DESC"
        End If
        If sSQL = "" Then Exit Sub

        ' Each row becomes a ListBoxItem whose Content is an entry holding the row ID and the
        ' trimmed text. Rows whose display column is null or empty are skipped, so fewer than 100
        ' items can appear.
        lstFavorites.Items.Clear()
        cmd.CommandText = sSQL
        rs = cmd.ExecuteReader()
        While rs.Read()
            If optDescription.IsChecked = True Then
                If Not rs.IsDBNull(rs.GetOrdinal("Description")) Then
                    If rs.GetString(rs.GetOrdinal("Description")) <> "" Then
                        nNewItemNumber = lstFavorites.Items.Add(New ListBoxItem)
                        lstFavorites.Items(nNewItemNumber).Content = New HomePagesSchedulerListViewsItemTemplate(CInt(rs.GetValue(rs.GetOrdinal("ID"))), Trim(rs.GetString(rs.GetOrdinal("Description"))))
                    End If
                End If
            End If
            If optAddress.IsChecked = True Then
                If Not rs.IsDBNull(rs.GetOrdinal("Address")) Then
                    If rs.GetString(rs.GetOrdinal("Address")) <> "" Then
                        nNewItemNumber = lstFavorites.Items.Add(New ListBoxItem)
                        lstFavorites.Items(nNewItemNumber).Content = New HomePagesSchedulerListViewsItemTemplate(CInt(rs.GetValue(rs.GetOrdinal("ID"))), Trim(rs.GetString(rs.GetOrdinal("Address"))))
                    End If
                End If
            End If
        End While
        cmd.Connection.Close()

        ' Every favorite has ItemData 0, so entries with equal text collapse to the first one.
        RemoveListBoxDuplicates(lstFavorites)
    End Sub

    ''' <summary>
    ''' Reloads lstFU from VisitedSites, either alphabetically or by visit count. The alphabetical
    ''' view takes up to 1000 rows with addresses cut to 50 characters. The count view takes up to
    ''' 100 rows shown as "count&lt;Tab&gt;address", with the address cut to 57 characters and the
    ''' count kept in ItemData.
    ''' </summary>
    Friend Sub FU_RefreshList()
        Dim sSQL As String
        Dim rs As OleDbDataReader
        Dim nNewItemNumber As Integer
        Dim TestItem As ListBoxItem

        If optFU_SortByQuantity Is Nothing Or optFU_SortByName Is Nothing Then Exit Sub

        Dim ex As Exception = Nothing
        Dim cmd As OleDbCommand = DBHandler.GetCommand(ex)


        sSQL = ""
        If optFU_SortByName.IsChecked = True Then
            sSQL = "SELECT TOP 1000 [ID], [Address] FROM [VisitedSites] " & _
             "ORDER BY [Address] ASC"
        End If
        If optFU_SortByQuantity.IsChecked = True Then
            ' IIf turns a null Qty into 0, so such rows sort last and CInt on Qty1 below never
            ' meets DBNull. The outer ORDER BY sorts only the 100 rows that the inner SELECT
            ' returns.
            sSQL = "SELECT * FROM (SELECT TOP 100 [ID], [Address], " & _
            "IIf(IsNull([Qty]), 0, [Qty]) As Qty1 FROM [VisitedSites]) " & _
             "ORDER BY Qty1 DESC"
        End If

        cmd.CommandText = sSQL

        rs = cmd.ExecuteReader()
        lstFU.Items.Clear()
        While rs.Read()
            If optFU_SortByQuantity.IsChecked = True Then
                If Not rs.IsDBNull(rs.GetOrdinal("Address")) Then
                    If rs.GetString(rs.GetOrdinal("Address")) <> "" Then
                        nNewItemNumber = lstFU.Items.Add(New ListBoxItem)
                        ' A row with Qty1 = 12 shows as "12", a tab, then the address.
                        ' lstFU_MouseMove strips everything up to the tab before dragging, so a
                        ' drop receives only the address.
                        lstFU.Items(nNewItemNumber).Content = New HomePagesSchedulerListViewsItemTemplate(CInt(rs.GetValue(rs.GetOrdinal("ID"))), rs.GetValue(rs.GetOrdinal("Qty1")).ToString & vbTab & Strings.Left(Trim(rs.GetString(rs.GetOrdinal("Address"))), 57), CInt(rs.GetValue(rs.GetOrdinal("Qty1"))))
                    End If
                End If
            End If
            If optFU_SortByName.IsChecked = True Then
                If Not rs.IsDBNull(rs.GetOrdinal("Address")) Then
                    If rs.GetString(rs.GetOrdinal("Address")) <> "" Then
                        nNewItemNumber = lstFU.Items.Add(New ListBoxItem)
                        lstFU.Items(nNewItemNumber).Content = New HomePagesSchedulerListViewsItemTemplate(CInt(rs.GetValue(rs.GetOrdinal("ID"))), Strings.Left(Trim(rs.GetString(rs.GetOrdinal("Address"))), 50))
                    End If
                End If
            End If
            If lstFU.Items.Count > nNewItemNumber Then TestItem = CType(lstFU.Items(nNewItemNumber), ListBoxItem)
        End While
        cmd.Connection.Close()

        ' In the count view the count appears in both Name and ItemData, so only rows with the
        ' same address and the same count collapse.
        RemoveListBoxDuplicates(lstFU)
    End Sub

    ''' <summary>
    ''' Reloads lstGroups with the tblGroup rows whose Preset is not 1, ordered by name. Names are
    ''' cut to 45 characters, and rows with a null or blank name are skipped.
    ''' </summary>
    Friend Sub Groups_RefreshList()
        Dim sSQL As String
        Dim rs As OleDbDataReader
        Dim nNewItemNumber As Integer

        Dim ex As Exception = Nothing
        Dim cmd As OleDbCommand = DBHandler.GetCommand(ex)

        sSQL = "SELECT [GroupID], [GroupName], [Dat] FROM [tblGroup] WHERE ([Preset] <> 1)" & _
        " ORDER BY [GroupName]"

        cmd.CommandText = sSQL

        rs = cmd.ExecuteReader()
        lstGroups.Items.Clear()
        While rs.Read()
            If Not rs.IsDBNull(rs.GetOrdinal("GroupName")) Then
                ' Comparing with > "" is True for any non-empty trimmed name.
                If Trim(rs.GetString(rs.GetOrdinal("GroupName"))) > "" Then
                    nNewItemNumber = lstGroups.Items.Add(New ListBoxItem)
                    ' GroupID is passed as both ID and ItemData, so RemoveListBoxDuplicates keeps
                    ' groups that share a name but have different IDs.
                    lstGroups.Items(nNewItemNumber).Content = New HomePagesSchedulerListViewsItemTemplate(CInt(rs.GetValue(rs.GetOrdinal("GroupID"))), _
                     Strings.Left(rs.GetString(rs.GetOrdinal("GroupName")), 45), CInt(rs.GetValue(rs.GetOrdinal("GroupID")).ToString))

                End If
            End If
        End While
        cmd.Connection.Close()

        RemoveListBoxDuplicates(lstGroups)
    End Sub

    ''' <summary>
    ''' Copies each HomePagesSchedule row into the cell at index k, taking Text from address and Tag
    ''' from the stored drag source. It needs BuildGrid to have created grd first, and k must lie
    ''' between 1 and 80.
    ''' </summary>
    Friend Sub LoadGrid()
        Dim k As Short
        Dim sSQL As String

        Dim rs As OleDbDataReader
        Dim ex As Exception = Nothing
        Dim cmd As OleDbCommand = DBHandler.GetCommand(ex)

        sSQL = "SELECT [k], [address], [Tag] FROM [HomePagesSchedule]"
        cmd.CommandText = sSQL
        rs = cmd.ExecuteReader()

        While rs.Read()
            ' k is the cell index that SaveGrid wrote, so each row maps back to the same row and
            ' column.
            k = CType(rs.GetValue(rs.GetOrdinal("k")), Short)
            ' Setting Text raises grd_TextChanged, which enables Save and Cancel, so callers
            ' switch them off again afterwards.
            grd(k).Text = rs.GetString(rs.GetOrdinal("Address"))
            grd(k).Tag = rs.GetString(rs.GetOrdinal("Tag"))
        End While
        rs.Close()
        cmd.Connection.Close()

    End Sub

    ''' <summary>
    ''' Replaces the whole HomePagesSchedule table with the visible cells. It deletes every row,
    ''' then inserts one row per visible cell, empty ones included. Finally it disables Save and
    ''' Cancel so the window counts as having no pending changes.
    ''' </summary>
    Friend Sub SaveGrid()
        Dim sSQL As String

        Dim h As Short
        Dim ex As Exception = Nothing
        Dim cmd As OleDbCommand = DBHandler.GetCommand(ex)

        ' GetCommand reports a failure through ex. At this point nothing has been deleted yet, so
        ' the table stays as it was.
        If ex IsNot Nothing Then
            MessageBox.Show(Me, "Failed to command object", "Home Page Scheduler", MessageBoxButton.OK, MessageBoxImage.Error)
            Exit Sub
        End If

        Me.Cursor = System.Windows.Input.Cursors.Wait

        '-----------------------------------------------------------------------------------
        ' Clear the table
        sSQL = "DELETE FROM [HomePagesSchedule]"
        cmd.CommandText = sSQL
        cmd.ExecuteNonQuery()

        '-----------------------------------------------------------------------------------
        ' Fill the table with whatever is on the screen
        For h = 1 To UBound(grd)
            ' Header cells are hidden behind their labels and column 10 is hidden. So, once the
            ' window is shown, IsVisible limits the loop to the 56 schedule cells: Monday to
            ' Sunday in columns 2 to 9.
            If grd(h).IsVisible = True Then
                Dim s As String = ""
                ' Tag is an Object, and if CStr fails, On Error Resume Next leaves s as an empty
                ' string.
                On Error Resume Next
                s = CStr(grd(h).Tag)
                On Error GoTo 0
                ' The day is the row number and the hours value is column - 1. For h = 23,
                ' Fix(2.3) gives day 2 (Tuesday, since Monday is 1) and 23 Mod 10 - 1 gives 2, the
                ' slot labelled "3, 4, 5".
                sSQL = "INSERT INTO [HomePagesSchedule] ([address], [k], [day], [hours], [Tag]) " & _
                "VALUES (?, " & CStr(h) & ", " & _
                CStr(Fix(h / 10)) & ", " & CStr(h Mod 10 - 1) & ", ?)"
                cmd.CommandText = sSQL
                cmd.Parameters.Clear()
                ' OleDb binds ? markers by position, not by name, so the address parameter must be
                ' added before the Tag parameter. The address is cut to 254 characters.
                cmd.Parameters.AddWithValue("@address", Strings.Left(grd(h).Text, 254))
                ' If(s, "") stores an empty string in place of a null Tag.
                cmd.Parameters.AddWithValue("@Tag", If(s, ""))
                cmd.ExecuteNonQuery()
            End If
        Next h

        ' cmdClose_Click treats a disabled Save button as meaning there are no unsaved changes.
        cmdSave.IsEnabled = False
        cmdCancel.IsEnabled = False

        '-----------------------------------------------------------------------------------
        ' close connection associated with comand
        cmd.Connection.Close()

        Me.Cursor = System.Windows.Input.Cursors.Arrow
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Unlike the parameterless constructor, this one fills the three source lists before the
    ''' window is shown. The argument is not read.
    ''' </summary>
    Public Sub New(ByVal pLoadGroup As Boolean)
        InitializeComponent()

        Groups_RefreshList()
        FU_RefreshList()
        Favorites_RefreshList()
    End Sub

    '------------------------------------------------------------------------------------
    '  create a new form and show it as a dialog
    Public Shared Sub Instance(ByVal pOwner As MainWindow)
        ' The window is placed 20 right of and 50 below the owner's corner, made 40 narrower and
        ' 60 shorter than the owner, and kept at least 900 wide and 100 high. It is hidden from
        ' the taskbar, and ShowDialog returns only when it closes.
        Dim nForm As New HomePagesScheduler(True)
        With nForm
            .Owner = pOwner
            .Left = pOwner.Left + 20
            .Top = pOwner.Top + 50

            .Width = pOwner.Width - 40
            ' An 860-wide owner would give 820, which is raised to 900.
            If .Width < 900 Then .Width = 900

            .Height = pOwner.Height - 60
            If .Height < 100 Then .Height = 100

            .ShowInTaskbar = False

            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Removes later entries whose Name and ItemData both equal those of an earlier entry, keeping
    ''' the first occurrence. For each I, j runs from the end down to I + 1. That way each pair is
    ''' compared once, no item is compared with itself, and RemoveAt(j) shifts only items the inner
    ''' loop has already passed.
    ''' </summary>
    Private Sub RemoveListBoxDuplicates(ByRef lb As ListBox)
        Dim I As Short
        Dim j As Short

        If lb Is Nothing Then Exit Sub

        With lb
            For I = 0 To .Items.Count - 1
                ' check for duplicates
                For j = .Items.Count - 1 To I + 1 Step -1 'notice that j isn't 0.  Why?
                    ' Content is read late-bound, so every item's Content must be an entry that
                    ' has Name and ItemData.
                    If lb.Items(j).Content.Name = lb.Items(I).Content.Name And lb.Items(j).Content.ItemData = lb.Items(I).Content.ItemData Then .Items.RemoveAt(j)
                Next j
            Next I
        End With
    End Sub


    ''' <summary>
    ''' Empties Text and Tag of every visible cell, walking k from 1 to 80 in the order BuildGrid
    ''' numbered them. Hidden header cells keep their text. Any cell whose text really changes
    ''' enables Save and Cancel through grd_TextChanged.
    ''' </summary>
    Private Sub cmdCleanSchedule_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdCleanSchedule.Click
        Dim I As Integer, j As Integer, k As Integer

        ' Clean schedule
        For I = 1 To 8
            For j = 1 To 10
                k = k + 1
                If grd(k).IsVisible = True Then
                    grd(k).Text = ""
                    grd(k).Tag = ""
                End If
            Next j
        Next I

    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        ' Call the common saving function
        SaveGrid()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' discard changes that have been made and reload from database
        LoadGrid()
        ' LoadGrid's text changes enable the buttons, so they are switched off again and the
        ' reloaded grid counts as unchanged.
        boModified = False
        cmdSave.IsEnabled = False
        cmdCancel.IsEnabled = False
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        ' An enabled Save button serves as the unsaved-changes marker. Choosing Cancel in the
        ' prompt leaves the window open.
        If cmdSave.IsEnabled = True Then
            If MessageBox.Show(Me, "You did not save your changes yet! Close form and loose changes?", "You did not save your changes yet", MessageBoxButton.OKCancel, MessageBoxImage.Question) = MessageBoxResult.OK Then
                Me.Close()
            Else
                Exit Sub
            End If
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Resetting colours on the window's DragOver removes the yellow marking once the pointer
    ''' leaves a cell or label. The cell and label PreviewDragOver handlers mark the event handled,
    ''' so this reset does not run while the pointer is over them.
    ''' </summary>
    Private Sub HomePagesScheduler_DragOver(sender As Object, e As System.Windows.DragEventArgs) Handles Me.DragOver
        ColorGrid()
    End Sub

    Private Sub HomePagesScheduler_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyUp
        Select Case e.Key
            Case System.Windows.Input.Key.F1
                Display_Help("Schedule.html")
        End Select
    End Sub

    Private Sub Display_Help(v As String)

    End Sub

    ''' <summary>
    ''' BuildGrid must run before LoadGrid, because LoadGrid writes into the grd array that
    ''' BuildGrid creates.
    ''' </summary>
    Private Sub HomePagesScheduler_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        lblLine1.Text = "Home Pages Scheduler. Schedule configurations and individual web sites for specific 3-hours intervals of each day"
        lblLine2.Text = "DRAG and DROP into grid below the selected configuration name (from the 'Configurations' box above) or the name of web-site (from the 'Favorites' or 'Frequently Visited' boxes above)." & vbCrLf
        lblLine2.Text = lblLine2.Text & "If you drop selected name into blue cell with the day name (ex: 'Monday') then all hours of Monday will open the selected configuration as Home Page on specified day. " & vbCrLf
        lblLine2.Text = lblLine2.Text & "If you drop selected name into orange cell with specific hours (like '6,7,8') then all days will open the selected configuration as Home Page on specified hours. " & vbCrLf
        lblLine2.Text = lblLine2.Text & "If you drop selected name into white cell with words 'Days / Hours' (located in upper-left corner of grid) then all days and hours open the selected configuration as Home Page." & vbCrLf

        BuildGrid()
        LoadGrid()

        ' Re-set the change flags
        boModified = False

        ' Disable the accept and reset buttons
        cmdSave.IsEnabled = False
        cmdCancel.IsEnabled = False

        ' The buttons have no focus when these are set, so the Checked handlers, which require
        ' focus, do not reload any list here.
        optAddress.IsChecked = True
        optDescription.IsChecked = True
        optFU_SortByName.IsChecked = True
        optFU_SortByQuantity.IsChecked = True

    End Sub

    Private Sub HomePagesScheduler_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        ColorGrid()
    End Sub

    ''' <summary>
    ''' BuildGrid attaches this handler to every cell. Any text change enables Save and Cancel,
    ''' including changes made in code by LoadGrid or by the clear commands.
    ''' </summary>
    Private Sub grd_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)
        cmdSave.IsEnabled = True
        cmdCancel.IsEnabled = True
    End Sub

    ''' <summary>
    ''' With default cursors off and the event marked handled, the window's Cursor set at drag start
    ''' from the DragIcon resource stays for the whole drag.
    ''' </summary>
    Private Sub lstFavorites_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.GiveFeedbackEventArgs) Handles lstFavorites.GiveFeedback
        e.UseDefaultCursors = False
        e.Handled = True
    End Sub




    ''' <summary>
    ''' True from a left-button press on a Favorites item until the next button-up or mouse-leave on
    ''' the list. A mouse move starts a drag only while it is True.
    ''' </summary>
    Private lstFavoritesMouseIsDownOnListBoxItem As Boolean

    Private Sub lstFavorites_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles lstFavorites.MouseLeave
        lstFavoritesMouseIsDownOnListBoxItem = False
    End Sub

    Private Sub lstFavorites_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lstFavorites.MouseLeftButtonUp
        lstFavoritesMouseIsDownOnListBoxItem = False
    End Sub

    ''' <summary>
    ''' Once the button is down on an item, this starts a drag of the selected favorite. The
    ''' DataObject carries the shown text, and sDragSource records "Favorites:" plus the ID for the
    ''' target cell's Tag.
    ''' </summary>
    Private Sub lstFavorites_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lstFavorites.MouseMove
        If lstFavorites.SelectedItem Is Nothing Then Exit Sub
        ColorGrid()

        If lstFavoritesMouseIsDownOnListBoxItem Then
            If lstFavorites.SelectedItem Is Nothing Then Exit Sub
            Me.Cursor = New System.Windows.Input.Cursor(New IO.MemoryStream(My.Resources.DragIcon))

            ' Get the items to be dragged
            Dim j As Integer

            j = lstFavorites.SelectedItem.Content.ID
            If j = -1 Then Exit Sub

            sDragSource = "Favorites:" & j

            ' DoDragDrop blocks until the drop ends, so boDragStarted becomes True only after the
            ' drop handlers have run.
            System.Windows.DragDrop.DoDragDrop(lstFavorites, New DataObject(System.Windows.DataFormats.UnicodeText, lstFavorites.SelectedItem.Content.Name), System.Windows.DragDropEffects.Move)
            boDragStarted = True
        Else
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' Records the press, which lets the next mouse move over the list start a drag.
    ''' </summary>
    Private Sub lstFavoritesItem_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        lstFavoritesMouseIsDownOnListBoxItem = True
    End Sub


    Private Sub lstFU_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.GiveFeedbackEventArgs) Handles lstFU.GiveFeedback
        e.UseDefaultCursors = False
        e.Handled = True
    End Sub

    Private lstFUMouseIsDownOnListBoxItem As Boolean

    Private Sub lstFU_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles lstFU.MouseLeave
        lstFUMouseIsDownOnListBoxItem = False
    End Sub

    Private Sub lstFU_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lstFU.MouseLeftButtonUp
        lstFUMouseIsDownOnListBoxItem = False
    End Sub

    ''' <summary>
    ''' Works like lstFavorites_MouseMove, but records "VisitedSites:" plus the ID, and the dragged
    ''' text depends on which sort view is active.
    ''' </summary>
    Private Sub lstFU_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lstFU.MouseMove
        If lstFU.SelectedItem Is Nothing Then Exit Sub
        ColorGrid()

        If lstFUMouseIsDownOnListBoxItem Then
            If lstFU.SelectedItem Is Nothing Then Exit Sub
            Me.Cursor = New System.Windows.Input.Cursor(New IO.MemoryStream(My.Resources.DragIcon))

            ' Get the items to be dragged
            Dim j As Integer

            j = lstFU.SelectedItem.Content.ID
            If j = -1 Then Exit Sub

            sDragSource = "VisitedSites:" & j

            Dim name As String
            If optFU_SortByQuantity.IsChecked Then
                ' Given the Name "12<Tab>abc", InStr finds the tab at position 3 and Mid returns
                ' from position 4, so only "abc" is dragged.
                name = Mid(lstFU.SelectedItem.Content.Name, InStr(1, lstFU.SelectedItem.Content.Name, vbTab) + 1)
            ElseIf optFU_SortByName.IsChecked Then
                name = lstFU.SelectedItem.Content.Name
            Else
                Exit Sub
            End If

            Dim DataObject = New System.Windows.DataObject(System.Windows.DataFormats.UnicodeText, name)
            System.Windows.DragDrop.DoDragDrop(lstFU, DataObject, System.Windows.DragDropEffects.Move)

            boDragStarted = True
        Else
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If
    End Sub

    Private Sub lstFUItem_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        lstFUMouseIsDownOnListBoxItem = True
    End Sub


    Private Sub lstGroups_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.GiveFeedbackEventArgs) Handles lstGroups.GiveFeedback
        e.UseDefaultCursors = False
        e.Handled = True
    End Sub


    Private lstGroupsMouseIsDownOnListBoxItem As Boolean

    Private Sub lstGroups_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles lstGroups.MouseLeave
        lstGroupsMouseIsDownOnListBoxItem = False
    End Sub

    Private Sub lstGroups_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles lstGroups.MouseLeftButtonUp
        lstGroupsMouseIsDownOnListBoxItem = False
    End Sub

    ''' <summary>
    ''' Unlike the other two lists, this calls ColorGrid even with no selection, and checks the
    ''' selection only once a press has been recorded.
    ''' </summary>
    Private Sub lstGroups_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lstGroups.MouseMove
        ColorGrid()

        If lstGroupsMouseIsDownOnListBoxItem Then
            If lstGroups.SelectedItem Is Nothing Then Exit Sub
            Dim j As Integer = -1

            Me.Cursor = New System.Windows.Input.Cursor(New IO.MemoryStream(My.Resources.DragIcon))

            ' Get the items to be dragged
            j = lstGroups.SelectedItem.Content.ID
            If j = -1 Then Exit Sub

            ' Only sDragSource carries the group ID; the DataObject carries the group name shown
            ' in the list.
            sDragSource = "tblGroup:" & j

            System.Windows.DragDrop.DoDragDrop(lstGroups, New DataObject(System.Windows.DataFormats.UnicodeText, lstGroups.SelectedItem.Content.Name), System.Windows.DragDropEffects.Move)

            boDragStarted = True
        Else
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If
    End Sub

    Private Sub lstGroupsItem_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        lstGroupsMouseIsDownOnListBoxItem = True
    End Sub

    ''' <summary>
    ''' Checked also fires when IsChecked is set in code. Requiring focus means a user click, which
    ''' focuses the button, reloads the list while code-driven changes such as those in Loaded do
    ''' not.
    ''' </summary>
    Private Sub optAddress_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optAddress.Checked
        If sender.IsChecked And sender.isFocused Then
            Favorites_RefreshList()
        End If
    End Sub

    Private Sub optDescription_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optDescription.Checked
        If sender.IsChecked And sender.isFocused Then
            Favorites_RefreshList()
        End If
    End Sub

    ''' <summary>
    ''' Applies the same focus rule as the favorites options, reloading lstFU.
    ''' </summary>
    Private Sub optFU_SortByQuantity_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optFU_SortByQuantity.Checked
        If sender.IsChecked And sender.isFocused Then
            FU_RefreshList()
        End If
    End Sub

    Private Sub optFU_SortByName_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optFU_SortByName.Checked
        If sender.IsChecked And sender.isFocused Then
            FU_RefreshList()
        End If
    End Sub

    Private Sub optLastVisitDate_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optLastVisitDate.Checked
        If sender.IsChecked And sender.isFocused Then
            Favorites_RefreshList()
        End If
    End Sub

    Private Sub optQuantity_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optQuantity.Checked
        If sender.IsChecked And sender.isFocused Then
            Favorites_RefreshList()
        End If
    End Sub

    Private Sub optSortByName_Checked(sender As Object, e As System.Windows.RoutedEventArgs) Handles optSortByName.Checked
        If sender.IsChecked And sender.isFocused Then
            Favorites_RefreshList()
        End If
    End Sub

    ''' <summary>
    ''' Creates the 8 × 10 grid of TextBoxes in my_grd, then colours, tags and names the header
    ''' cells and hides column 10. Last, it lays a Label over each header cell through PlaceLabel.
    ''' </summary>
    Private Sub BuildGrid()
        Dim i As Short
        Dim j As Short
        Dim k As Short

        k = 0
        ReDim grd(0)
        ReDim lbl(0)

        '----------------------------------------------------------------------------------
        'Dynamically add 10 x 8 grid
        For i = 1 To 8
            For j = 1 To 10
                ' k = (i - 1) * 10 + j. For i = 3 and j = 4, k = 24 is placed at Grid row 2,
                ' column 3: the Tuesday row, slot "6, 7, 8".
                k = CType((k + 1), Short)
                ' Growing grd one element per cell leaves UBound(grd) at 80, which the loops using
                ' UBound(grd) rely on.
                ReDim Preserve grd(k)
                grd(k) = New System.Windows.Controls.TextBox

                ' Add to event handlers
                AddHandler grd(k).LostFocus, AddressOf grd_LostFocus
                AddHandler grd(k).PreviewDragOver, AddressOf grd_PreviewDragOver
                AddHandler grd(k).PreviewDrop, AddressOf grd_PreviewDrop
                AddHandler grd(k).TextChanged, AddressOf grd_TextChanged

                ' Associate properties to text controls
                grd(k).Text = ""
                System.Windows.Controls.Grid.SetRow(grd(k), CInt(i - 1))
                grd(k).Height = System.Double.NaN
                grd(k).VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                System.Windows.Controls.Grid.SetColumn(grd(k), CInt(j - 1))
                grd(k).Width = System.Double.NaN
                grd(k).HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                grd(k).Visibility = System.Windows.Visibility.Visible
                ' Ordinary cells start with their row number as Tag. Header cells get "day",
                ' "hour" or "Days / Hours" further down, and the label handlers test for these
                ' values.
                grd(k).Tag = CStr(i)
                grd(k).AllowDrop = True
                grd(k).FontFamily = New System.Windows.Media.FontFamily("MS Sans Serif")
                grd(k).Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)
                grd(k).FontSize = 11.0#

                ' Readonly stops it from adjusting the content with drag/drop or ctrl-X/V because
                ' the drop function is created already.  This does allow it to change as the
                ' hour bar label code is about to add a custom drop function for that as well.
                grd(k).IsReadOnly = True

                ' Add to the grid
                my_grd.Children.Add(grd(k))

                ' Show the day vs hours
                Select Case k
                    ' The first-column cells 11, 21 … 71 become light-blue day headers tagged
                    ' "day".
                    Case 11, 21, 31, 41, 51, 61, 71, 81
                        grd(k).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 255, 255))
                        grd(k).Tag = ("day")
                End Select
            Next j
        Next i

        ' hour row
        For k = 2 To 10
            ' Header-row cells 2 to 10 get orange colouring, centred text and the "hour" tag; cell
            ' 10 is hidden afterwards.
            grd(k).TextAlignment = System.Windows.TextAlignment.Center
            grd(k).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 224, 192))
            System.Windows.Controls.Grid.SetRow(grd(k), 0)
            System.Windows.Controls.Grid.SetColumn(grd(k), CInt(k - 1))
            grd(k).Tag = "hour"
        Next k

        ' Labels
        System.Windows.Controls.Grid.SetRow(grd(1), 0)
        System.Windows.Controls.Grid.SetColumn(grd(1), 0)
        grd(1).Tag = "Days / Hours"
        grd(1).Text = "Days / Hours"

        ' Each column header names the three hours its slot covers. SaveGrid stores column - 1 as
        ' the slot, so "0, 1, 2" is slot 1 and "21, 22, 23" is slot 8.
        grd(2).Text = "0, 1, 2"
        grd(3).Text = "3, 4, 5"
        grd(4).Text = "6, 7, 8"
        grd(5).Text = "9, 10, 11"
        grd(6).Text = "12, 13, 14"
        grd(7).Text = "15, 16, 17"
        grd(8).Text = "18, 19, 20"
        grd(9).Text = "21, 22, 23"
        grd(11).Text = "Monday"
        grd(21).Text = "Tuesday"
        grd(31).Text = "Wednesday"
        grd(41).Text = "Thursday"
        grd(51).Text = "Friday"
        grd(61).Text = "Saturday"
        grd(71).Text = "Sunday"

        ' Labels are placed only after the header texts, colours and tags are set, because
        ' PlaceLabel copies all three from the cell it covers.
        For k = 1 To 80
            Select Case k
                Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 11, 21, 31, 41, 51, 61, 71
                    '---------------------------------------------------------------------
                    'Put the labels on
                    PlaceLabel(k)

                Case 10, 20, 30, 40, 50, 60, 70, 80
                    grd(k).Visibility = System.Windows.Visibility.Hidden
            End Select
        Next k

        ' The corner label is also stretched over its cell, centred and drawn bold.
        lbl(1).Height = System.Double.NaN
        lbl(1).VerticalAlignment = System.Windows.VerticalAlignment.Stretch
        System.Windows.Controls.Grid.SetRow(lbl(1), 0)
        lbl(1).Width = System.Double.NaN
        lbl(1).HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
        System.Windows.Controls.Grid.SetColumn(lbl(1), 0)
        lbl(1).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
        lbl(1).VerticalContentAlignment = System.Windows.VerticalAlignment.Center
        lbl(1).FontWeight = System.Windows.FontWeights.Bold

    End Sub

    ''' <summary>
    ''' Creates the Label that stands in for header cell k, at row k \ 10 and column k Mod 10 - 1.
    ''' For k = 41 that is row 4, column 0, Thursday. The label copies the cell's background, text,
    ''' font and Tag, and the cell is hidden so the label receives drops and double-clicks.
    ''' </summary>
    Private Sub PlaceLabel(ByVal k As Short)
        ' Growing lbl to k leaves the indexes skipped between header cells as Nothing.
        ReDim Preserve lbl(k)
        lbl(k) = New System.Windows.Controls.Label

        AddHandler lbl(k).MouseDoubleClick, AddressOf lbl_MouseDoubleClick
        AddHandler lbl(k).PreviewDragOver, AddressOf lbl_PreviewDragOver
        AddHandler lbl(k).PreviewDrop, AddressOf lbl_PreviewDrop
        lbl(k).Background = grd(k).Background
        System.Windows.Controls.Grid.SetColumn(lbl(k), CInt(k Mod 10 - 1))
        System.Windows.Controls.Grid.SetRow(lbl(k), CInt(k \ 10))
        lbl(k).Width = Double.NaN
        lbl(k).HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
        lbl(k).Height = Double.NaN
        lbl(k).VerticalAlignment = System.Windows.VerticalAlignment.Stretch
        lbl(k).Content = grd(k).Text
        lbl(k).FontFamily = New System.Windows.Media.FontFamily(grd(k).FontFamily.Source)
        lbl(k).FontWeight = grd(k).FontWeight
        grd(k).Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Black)

        lbl(k).FontSize = 13
        grd(k).Visibility = System.Windows.Visibility.Hidden
        lbl(k).Visibility = System.Windows.Visibility.Visible
        lbl(k).Tag = grd(k).Tag
        lbl(k).AllowDrop = True
        lbl(k).HorizontalContentAlignment = System.Windows.HorizontalAlignment.Center
        lbl(k).VerticalContentAlignment = System.Windows.VerticalAlignment.Center

        my_grd.Children.Add(lbl(k))

    End Sub

    ''' <summary>
    ''' Double-clicking an hour label clears that slot for all seven days, and a day label clears
    ''' that day's eight slots. The corner label clears every cell after a confirmation. Save and
    ''' Cancel are enabled afterwards even if nothing changed.
    ''' </summary>
    Private Sub lbl_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Dim i As Short, j As Short
        Dim k As Short

        ' find label that event belongs to
        k = UBound(lbl)
        For i = 1 To k
            If lbl(i) Is sender Then Exit For
        Next i

        ' double clicking clears day's row or hour's column
        If lbl(i).Tag = "hour" Then
            For j = 1 To 7
                ' For the hour label at i = 4 ("6, 7, 8") this clears cells 14, 24 … 74.
                grd(i + j * 10).Text = ""
                grd(i + j * 10).Tag = ""
            Next j
        End If

        If lbl(i).Tag = "day" Then
            For j = 1 To 8
                ' For the day label at i = 21 (Tuesday) this clears cells 22 to 29.
                grd(CShort(i + j)).Text = ""
                grd(CShort(i + j)).Tag = ""
            Next j
        End If

        If lbl(i).Tag = "Days / Hours" Then
            If System.Windows.MessageBox.Show(Me, "Clear all cells?", "Action validation", MessageBoxButton.OKCancel, MessageBoxImage.Question) = MessageBoxResult.OK Then
                For j = 1 To UBound(grd)
                    grd(j).Text = ""
                    grd(j).Tag = ""
                Next j
            End If
        End If

        cmdSave.IsEnabled = True
        cmdCancel.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Handles a drop onto a header label, using the first 40 characters of the dropped text,
    ''' trimmed. That text and sDragSource go into a whole slot column, a whole day row, or, for the
    ''' corner label, every visible non-header cell. Afterwards it restores the default colours and
    ''' enables Save and Cancel; non-text data is ignored.
    ''' </summary>
    Private Sub lbl_PreviewDrop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        ' Marking the preview event handled keeps the drop from going on to other handlers.
        e.Handled = True

        Dim i As Integer
        Dim j As Short
        Dim k As Short

        Dim s As String

        k = UBound(lbl)
        For i = 1 To k
            If lbl(i) Is sender Then Exit For
        Next i

        If Not e.Data.GetDataPresent(DataFormats.UnicodeText) Then ' or DataFormats.Text
            ' The dragged data is not text
        Else
            ' The dragged data is text
            s = CType(e.Data.GetData(DataFormats.UnicodeText), String)
            s = Trim(Strings.Left(s, 40))

            '----------------------------------------------------------------------------------------
            'If in the first column, put in all the columns of that row (day of the week)

            If lbl(i).Tag = "hour" Then
                For j = 1 To 7
                    grd(i + j * 10).Text = s
                    grd(i + j * 10).Tag = sDragSource
                Next j
            End If

            If lbl(i).Tag = "day" Then
                For j = 1 To 8
                    grd(i + j).Text = s
                    grd(i + j).Tag = sDragSource
                Next j
            End If

            If lbl(i).Tag = "Days / Hours" Then
                ' Set everything to the same as the upper left label
                For j = 1 To UBound(grd)
                    On Error Resume Next
                    ' Header cells are excluded by their Tag and hidden cells by IsVisible, so
                    ' only the 56 schedule cells are filled.
                    If Trim(CStr(grd(j).Tag)) <> "day" And Trim(CStr(grd(j).Tag)) <> "hour" And grd(j).IsVisible = True Then
                        On Error GoTo 0
                        grd(j).Text = s
                        grd(j).Tag = sDragSource
                    End If
                Next j
            End If

            ' Cleared after use, so a later drop with no fresh drag start writes an empty source.
            sDragSource = ""

            ' reset the background of all cells to default color
            lbl(1).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
            On Error Resume Next
            For j = 1 To UBound(lbl)
                If lbl(j).Tag = "hour" Then lbl(j).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 224, 192))
                If lbl(j).Tag = "day" Then lbl(j).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 255, 255))
            Next j

            ' reset the background of all grid cells to default color
            For j = 1 To UBound(grd)
                If Not (j = i) Then
                    grd(j).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
                End If
            Next j

            cmdSave.IsEnabled = True
            cmdCancel.IsEnabled = True
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' While a drag is over a header label, this paints that label yellow, restores the other
    ''' labels to their header colours and turns every cell white. It does nothing but mark the
    ''' event handled when a debugger is attached.
    ''' </summary>
    Private Sub lbl_PreviewDragOver(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        If Debugger.IsAttached Then
            e.Handled = True
            Exit Sub
        End If

        Dim i As Short

        ' lbl holds Nothing entries and sender is late-bound, so errors in this loop are passed
        ' over.
        On Error Resume Next
        sender.BackGround = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Yellow)
        For i = 1 To UBound(lbl)
            If Not (lbl(i) Is sender) And Not (lbl(i) Is Nothing) Then
                If lbl(i).Tag = "hour" Then lbl(i).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 224, 192))
                If lbl(i).Tag = "day" Then lbl(i).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 255, 255))
                If lbl(i).Tag = "Days / Hours" Then lbl(i).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
            End If
        Next i

        ' reset the background of all cells to default color

        For i = 1 To UBound(grd)
            grd(i).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        Next i

        e.Handled = True
    End Sub

    ''' <summary>
    ''' After a drag has finished, a cell that loses focus drops any leftover yellow highlight.
    ''' </summary>
    Private Sub grd_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If boDragStarted Then
            sender.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        End If
    End Sub

    ''' <summary>
    ''' Handles a drop onto one cell: the cell gets the first 40 characters of the text, trimmed,
    ''' and its Tag gets sDragSource. The cell is read-only, so the text changes only through this
    ''' handler.
    ''' </summary>
    Private Sub grd_PreviewDrop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        e.Handled = True

        If Not e.Data.GetDataPresent(DataFormats.UnicodeText) Then
            ' The dragged data is not text
            Exit Sub
        Else
            ' The dragged data is text
            Dim s As String
            s = CType(e.Data.GetData(DataFormats.UnicodeText), String)
            s = Trim(Strings.Left(s, 40))
            sender.Text = s
            sender.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
            boDragStarted = False
            sender.Tag = sDragSource

            sDragSource = ""
            cmdSave.IsEnabled = True
            cmdCancel.IsEnabled = True
            Me.Cursor = System.Windows.Input.Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' While a drag is over a cell, this paints that cell yellow, restores the header labels to
    ''' their colours and turns every other cell white.
    ''' </summary>
    Private Sub grd_PreviewDragOver(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)
        If Debugger.IsAttached Then
            e.Handled = True
            Exit Sub
        End If

        Dim i As Object
        Dim k As Object
        On Error Resume Next
        ' Highlight shadow column

        sender.Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Yellow)

        For i = 1 To UBound(lbl)
            If lbl(i).Tag = "hour" Then lbl(i).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 224, 192))
            If lbl(i).Tag = "day" Then lbl(i).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 255, 255))
        Next i


        ' reset the background of all cells to default color
        For k = 1 To UBound(grd)
            If Not (grd(k) Is sender) Then grd(k).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        Next k


        e.Handled = True
    End Sub

    ''' <summary>
    ''' Restores the resting colours: header labels go back to orange, light blue or white according
    ''' to their Tag, and every cell to white. Mouse moves and window drag-over call it, so
    ''' highlights from the drag-over handlers disappear; under a debugger it does nothing.
    ''' </summary>
    Private Sub ColorGrid()
        Dim myIndex As Short

        ' The lbl array holds Nothing entries, and this makes the loop step past them.
        On Error Resume Next
        If Debugger.IsAttached Then Exit Sub

        ' reset the background of all labels to default color
        For myIndex = 1 To UBound(lbl)
            If lbl(myIndex).Tag = "hour" Then lbl(myIndex).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 224, 192))
            If lbl(myIndex).Tag = "day" Then lbl(myIndex).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(192, 255, 255))
            If lbl(myIndex).Tag = "Days / Hours" Then lbl(myIndex).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        Next myIndex

        ' reset the background of all cells to default color
        For myIndex = 1 To UBound(grd)
            grd(myIndex).Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White)
        Next myIndex
    End Sub

    Private Sub fraFavorites_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.GiveFeedbackEventArgs) Handles fraFavorites.GiveFeedback
        e.UseDefaultCursors = False
        e.Handled = True
    End Sub


    ''' <summary>
    ''' GiveFeedback is also handled at window level, so the custom drag cursor stays wherever the
    ''' drag passes over the window.
    ''' </summary>
    Private Sub HomePagesScheduler_GiveFeedback(sender As Object, e As System.Windows.GiveFeedbackEventArgs) Handles Me.GiveFeedback
        e.UseDefaultCursors = False
        e.Handled = True
    End Sub
End Class
