' Options dialog that copies application-wide settings from global variables into its controls,
' lets the user change them, and writes them back to the globals and the database on Apply or on a
' confirmed close. A dirty flag, set by most change handlers, drives the unsaved-changes prompt in
' Closing. Loaded clears that flag at its end, because filling the controls fires those same
' handlers. Some choices take effect at once instead of waiting for Apply: the tab overflow
' strategy goes straight to the owner window's tabs, a theme pick changes the app theme, and
' tooltip colors, font and style go through ChangeTooltipsSettings. The window also runs
' maintenance against the OleDb database and the visual history folder: rebuilding the
' blocked-words table, deleting history for a date range, compacting databases, and clearing
' cookies, which replaces the owner window and opens a fresh copy of this dialog.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.IO

Public Class Options
    ''' <summary>
    ''' Pairs a display name with a key for the theme list box. ToString returns the display name,
    ''' so the list box shows it without a template. The selection handler reads the key back
    ''' through ItemData.
    ''' </summary>
    Private Class ListViewItemTemplate
        Private sName As String = ""
        Private sValue As String = ""

        Public Sub New()
        End Sub
        Public Sub New(Name As String, Value As String)
            sName = Name
            sValue = Value
        End Sub

        Public Property Name As String
            Get
                Return sName
            End Get
            Set(ByVal Value As String)
                sName = Value
            End Set
        End Property

        Public Property ItemData As String
            Get
                Return sValue
            End Get
            Set(ByVal Value As String)
                sValue = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return sName
        End Function
    End Class
    ''' <summary>
    ''' Creates a new dialog owned by the given window and shows it modally, optionally opening on a
    ''' given tab (-1 keeps the XAML default). Any exception while constructing or showing it is
    ''' caught and ignored, so the caller always returns normally. DeleteCoockies passes tab 1 when
    ''' it reopens the dialog.
    ''' </summary>
    Shared Sub Show(owner As Window, Optional intActiveTab As Integer = -1)
        Try
            Dim optionsWindow As New Options()
            optionsWindow.Owner = owner
            If intActiveTab <> -1 Then
                optionsWindow.mainTabs.SelectedIndex = intActiveTab
            End If
            optionsWindow.ShowDialog()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True once any setting control has changed since the last load, apply or save. Closing reads
    ''' it to decide whether to ask about saving, and DeleteCoockies clears it so its own Close does
    ''' not prompt.
    ''' </summary>
    Private boolDirty As Boolean
    ''' <summary>
    ''' Set by the first ContentRendered. Until then, Activated skips the tooltip sync because the
    ''' controls have not been rendered yet.
    ''' </summary>
    Private m_ContentWasRendered As Boolean

    ''' <summary>
    ''' Cached tooltip-enabled state last applied by SwitchTooltipsVisibility, compared with the
    ''' global to skip redundant work.
    ''' </summary>
    Private m_TooltipsVisible As Boolean
    ''' <summary>
    ''' Brushes captured in Loaded before the radio buttons are set. Each tab-strategy handler puts
    ''' the other group's border brush back to its captured value after marking its own group red.
    ''' </summary>
    Private oldBorderBrushForGbShrink As Brush
    Private oldBorderBrushForGbWrapBorder As Brush
    Private oldBorderThicknessForGbShrink As Thickness
    Private oldBorderThicknessForGbWrap As Thickness

    Private Sub btnCleanSavedText_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Clears every saved input-field entry in one call, then confirms with a message box. No
        ' confirmation is asked first.
        InputFields.RemoveFieldsFromDatabase()
        MessageBox.Show("Completed!", App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub btnCompactDatabases_Click(sender As Object, e As RoutedEventArgs)
        ' The compression date is recorded before the attempt, so whether or not compaction
        ' succeeds, CheckIfNeedCompactDatabases will not trigger background compaction again for
        ' another seven days.
        g_dtm_Database_Last_Compression_Date = DateTime.Now
        ' Passed to CompactDatabases to receive failure details; its text goes into the error
        ' message when the call returns False.
        Dim error1 As New Exception()
        Dim b As Boolean = CompactDatabases(error1)
        If b = True Then
            MessageBox.Show("Databases were successfully compacted", App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
        Else
            MessageBox.Show("A problem occured while compacting databases: " + error1.ToString(), App.Name, MessageBoxButton.OK, MessageBoxImage.[Error])
        End If
    End Sub

    Private Sub cmdParentalControlSettings_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Password check gate. On failure the enable checkbox is locked and the word list hidden.
        ' On success the controls are unlocked and the list is reloaded from the database, so the
        ' text box always shows what is stored.
        Dim r = ParentalPasswordValidation.Show(Me)
        If r = False Then
            chkParentalControlEnabled.IsEnabled = False
            lblBlockPagesWithWords.Visibility = Visibility.Hidden
            txtWordsToIgnore.Visibility = Visibility.Hidden
        Else
            chkParentalControlEnabled.IsEnabled = True
            cmdChangePassword.IsEnabled = True

            lblBlockPagesWithWords.Visibility = Visibility.Visible

            cmdUpdateListOfBlockedWords.IsEnabled = True

            Dim myConnection As New OleDbConnection(g_con_string)
            myConnection.Open()

            ' Words come back sorted and are joined one per line with CRLF, the same separator
            ' cmdUpdateListOfBlockedWords splits on when saving.
            Dim strSQL = "SELECT Word FROM [ForbiddenWords] ORDER BY [Word]"
            Dim myCommand As New OleDbCommand(strSQL, myConnection)

            Dim dr As OleDbDataReader
            dr = myCommand.ExecuteReader()

            Dim lngRecordsCount = 0

            txtWordsToIgnore.Text = ""
            Do While dr.Read()
                Dim sWordTemp As String = CStr(dr.Item(0))
                txtWordsToIgnore.Text = txtWordsToIgnore.Text + sWordTemp + vbCrLf
            Loop
            dr.Close()
            myCommand.Dispose()

            myConnection.Close()
            txtWordsToIgnore.Visibility = Visibility.Visible
        End If

    End Sub

    Private Sub cmdUpdateListOfBlockedWords_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim myConnection As New OleDbConnection(g_con_string)
        myConnection.Open()

        ' Commas become line breaks so a comma-separated list is accepted, and double quotes,
        ' apostrophes and backticks (character codes 34, 39 and 96) are stripped. Example: "cat,
        ' dog" becomes "cat" and " dog" on separate lines; the second keeps its leading space
        ' because only blank-checking, not storing, uses Trim.
        txtWordsToIgnore.Text = Replace(txtWordsToIgnore.Text, ",", vbCrLf)
        txtWordsToIgnore.Text = Replace(txtWordsToIgnore.Text, Chr(34), "")
        txtWordsToIgnore.Text = Replace(txtWordsToIgnore.Text, Chr(39), "")
        txtWordsToIgnore.Text = Replace(txtWordsToIgnore.Text, Chr(96), "")
        txtWordsToIgnore.Text = Trim(txtWordsToIgnore.Text)

        Dim lngRecordsCount As Long = 0
        Dim l As Long

        ' The table is emptied and refilled from the text box rather than updated row by row.
        ' These are separate statements with no transaction, so an exception partway leaves only
        ' the rows inserted before it.
        Dim strSQL = "DELETE FROM [ForbiddenWords]"
        Dim myCommand As New OleDbCommand(strSQL, myConnection)
        Try
            myCommand.ExecuteNonQuery()

            Dim arr = Split(txtWordsToIgnore.Text, vbCrLf)
            ' The in-memory array gets every line, blank ones included, while only non-blank lines
            ' are written to the table. After a save, the array and the table can therefore differ
            ' in length.
            ReDim g_s_BlockedWords(UBound(arr))
            For l = 0 To UBound(arr)
                g_s_BlockedWords(l) = arr(l)
                ' Trim(...) > "" is a string comparison that is true for any line with a non-space
                ' character. Only such lines are inserted, as a parameter, so the word is not
                ' spliced into the SQL text.
                If Trim(g_s_BlockedWords(l)) > "" And g_s_BlockedWords(l) <> vbCrLf Then
                    strSQL = "INSERT INTO [ForbiddenWords] ([Word]) VALUES (?)"
                    myCommand.Dispose()
                    myCommand = New OleDbCommand(strSQL, myConnection)
                    myCommand.Parameters.AddWithValue("@Word", arr(l))
                    myCommand.ExecuteNonQuery()
                End If
            Next l
        Finally
            ' Runs even when an insert throws, so the last command is disposed and the connection
            ' closed. The exception still propagates to the caller.
            myCommand.Dispose()

            myConnection.Close()
        End Try

    End Sub

    Private Sub chkParentalControlEnabled_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Static locals in an instance method persist per window instance, so the blocked words
        ' load at most once per dialog, on the first time the box is checked.
        Static bBlockedWordsLoaded As Boolean
        If chkParentalControlEnabled.IsChecked Then
            MessageBox.Show(Me, "The parental control is enabled now.", "Parental control", MessageBoxButton.OK, MessageBoxImage.Information)
            If Not bBlockedWordsLoaded Then
                LoadListOfBlockedWords()
                bBlockedWordsLoaded = True
            End If
            cmdUpdateListOfBlockedWords.IsEnabled = True
        Else
            MessageBox.Show(Me, "The parental control is disabled now.", "Parental control", MessageBoxButton.OK, MessageBoxImage.Information)
        End If
        ' Only the checkbox changes here; the global flag is written by SettingsToVariables on
        ' Apply or a confirmed close.
        Me.boolDirty = True
    End Sub

    Private Sub cmdApply_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdApply.Click
        ' Controls must be copied to the globals before SaveSettingsToDatabase, which saves from
        ' those globals. The dirty flag is cleared last, so a later Closing on this hidden window
        ' does not prompt again.
        Me.SettingsToVariables()
        SaveSettingsToDatabase()
        Me.Hide()
        ChangeTooltipsSettings()
        Me.boolDirty = False
    End Sub

    Private Sub SettingsToVariables()
        ' If neither radio button is checked, the previous strategy string is kept unchanged.
        If rbShrink.IsChecked Then
            g_s_TabsOverloadStrategy = "Shrink"
        Else
            If rbWrap.IsChecked Then
                g_s_TabsOverloadStrategy = "Wrap"
            End If
        End If

        g_bo_DeleteHistory_At_The_End = optHistory_RecordAndDelete.IsChecked.Value

        ' One radio pair governs both cookies and temporary files, so the two globals are always
        ' set to the same value.
        If optCookiesAndTemporaryFiles_RecordAndDelete.IsChecked Then
            g_bo_DeleteCookies_At_The_End = True
            g_bo_DeleteTempFiles_At_The_End = True
        Else
            g_bo_DeleteCookies_At_The_End = False
            g_bo_DeleteTempFiles_At_The_End = False
        End If

        g_bo_DisplayCleaningSummaryAtTheEnd = chkDisplayCleaningSummaryAtTheEnd.IsChecked.Value
        g_bo_ParentalControlEnabled = chkParentalControlEnabled.IsChecked.Value
        g_bo_Record_Visual_History_on_the_Parallel_Search_form = chkRecordVisualHistoryOnTheParallelSearchForm.IsChecked.Value
        g_bo_Enable_Ads_Suppressor_From_Beginning = chkSuppressAds.IsChecked.Value

        If chkSendDoNotTrackRequest.IsChecked Then
            g_bo_Enable_DNT = True
        Else
            g_bo_Enable_DNT = False
        End If

        ' The placeholder text shown in the box, or a blank entry, maps to a stored prompt string;
        ' Loaded maps that string back to the placeholder. Apostrophes in a real nickname are
        ' replaced with backticks.
        If (txtNickName.Text = "Enter you NICK NAME here!") Or (Trim(txtNickName.Text) = "") Then
            g_sNickName = "Enter you NICK NAME using Options form!"
        Else
            g_sNickName = Replace(Trim(txtNickName.Text), "'", "`")
        End If

        ' TooltipFont is only set after the font dialog has been accepted, so the tooltip font
        ' globals change only in that case.
        If (TooltipFont IsNot Nothing) Then
            g_boToolTip_FontBold = TooltipFont.Bold
            g_boToolTip_FontItalic = TooltipFont.Italic
            g_boToolTip_FontName = TooltipFont.FontFamily.Name
            g_boToolTip_FontSize = TooltipFont.Size
            g_boToolTip_FontStrikethrough = TooltipFont.Strikeout
            g_boToolTip_FontUnderline = TooltipFont.Underline
        End If

    End Sub

    Private Sub Options_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If Me.boolDirty Then
            Dim s As MessageBoxResult
            ' Yes saves and lets the window close, No closes without saving, and Cancel (also
            ' returned when the box is dismissed) sets e.Cancel to keep the window open.
            s = MessageBox.Show(Me, "Your latest changes are not yet saved. Save them now?", "Warning", MessageBoxButton.YesNoCancel, MessageBoxImage.Exclamation)
            If s = MessageBoxResult.Yes Then
                Me.SettingsToVariables()
                SaveSettingsToDatabase()
            Else
                If s = MessageBoxResult.No Then
                Else
                    If s = MessageBoxResult.Cancel Then
                        e.Cancel = True
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub Options_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Setting IsChecked on any of these controls raises its Checked or CheckStateChanged
        ' handler, which marks the window dirty. This is why boolDirty is reset at the end of this
        ' method.
        If g_bo_DeleteCookies_At_The_End = False Then
            optCookiesAndTemporaryFiles_RecordNormally.IsChecked = True
        Else
            optCookiesAndTemporaryFiles_RecordAndDelete.IsChecked = g_bo_DeleteCookies_At_The_End
        End If

        If g_bo_DeleteHistory_At_The_End = False Then
            optHistory_RecordNormally.IsChecked = True
        Else
            optHistory_RecordAndDelete.IsChecked = g_bo_DeleteHistory_At_The_End
        End If

        chkDisplayCleaningSummaryAtTheEnd.IsChecked = g_bo_DisplayCleaningSummaryAtTheEnd
        chkParentalControlEnabled.IsChecked = g_bo_ParentalControlEnabled
        chkRecordVisualHistoryOnTheParallelSearchForm.IsChecked = g_bo_Record_Visual_History_on_the_Parallel_Search_form
        chkSendDoNotTrackRequest.IsChecked = g_bo_Enable_DNT
        chkSuppressAds.IsChecked = g_bo_Enable_Ads_Suppressor_From_Beginning

        ' Must run before the tab-strategy radio is set below, because the Checked handler that
        ' fires then reads these saved brushes.
        Me.oldBorderBrushForGbShrink = gbShrinkBorder.Background
        Me.oldBorderBrushForGbWrapBorder = gbWrapBorder.Background

        ' Checking a radio here fires rbShrink_Checked or rbWrap_Checked, which also re-applies
        ' the strategy to the owner's tabs. An unknown strategy string leaves both unchecked.
        If g_s_TabsOverloadStrategy = "Shrink" Then
            rbShrink.IsChecked = True
        Else
            If g_s_TabsOverloadStrategy = "Wrap" Then
                rbWrap.IsChecked = True
            End If
        End If

        If (g_sNickName = "Enter you NICK NAME using Options form!") Or (g_sNickName = "") Then
            txtNickName.Text = "Enter you NICK NAME here!"
        Else
            txtNickName.Text = g_sNickName
        End If

        If (g_boDisplayTextDescriptionsUnderButtons = True) Then
            chkDisplayTooltips.IsChecked = True
        End If

        ' Style 1 is rectangle and 2 is rounded, matching the values the two radio handlers store.
        ' Checking one also triggers ChangeTooltipsSettings.
        If (g_lToolTipStyle = 1) Then
            rbTooltipStyleRectangle.IsChecked = True
        Else
            If (g_lToolTipStyle = 2) Then
                rbTooltipStyleRounded.IsChecked = True
            End If
        End If

        ' The second argument is the key the selection handler maps to a theme name. The selection
        ' set below fires that handler, which reassigns the same theme.
        lbAvailableThemes.Items.Add(New ListViewItemTemplate("Aero", "Aero"))
        lbAvailableThemes.Items.Add(New ListViewItemTemplate("Classic", "Classic"))
        lbAvailableThemes.Items.Add(New ListViewItemTemplate("Luna Homestead", "LunaHomestead"))
        lbAvailableThemes.Items.Add(New ListViewItemTemplate("Luna Metallic", "LunaMetallic"))
        lbAvailableThemes.Items.Add(New ListViewItemTemplate("Luna Normal Color", "LunaNormalColor"))
        lbAvailableThemes.Items.Add(New ListViewItemTemplate("Royale", "Royale"))

        ' Maps the current theme name back to its list position; a theme not listed leaves nothing
        ' selected.
        If (EO.Wpf.ThemeManager.AppTheme = "Aero.NormalColor") Then lbAvailableThemes.SelectedIndex = 0
        If (EO.Wpf.ThemeManager.AppTheme = "Classic") Then lbAvailableThemes.SelectedIndex = 1
        If (EO.Wpf.ThemeManager.AppTheme = "Luna.Homestead") Then lbAvailableThemes.SelectedIndex = 2
        If (EO.Wpf.ThemeManager.AppTheme = "Luna.Metallic") Then lbAvailableThemes.SelectedIndex = 3
        If (EO.Wpf.ThemeManager.AppTheme = "Luna.NormalColor") Then lbAvailableThemes.SelectedIndex = 4
        If (EO.Wpf.ThemeManager.AppTheme = "Royale.NormalColor") Then lbAvailableThemes.SelectedIndex = 5

        ' Undoes the dirty marks raised by the programmatic control changes above, so only user
        ' edits count.
        Me.boolDirty = False

        ' Runs after the controls are filled; it starts background compaction if the last one was
        ' at least seven days ago.
        CheckIfNeedCompactDatabases()
    End Sub

    Private Sub cmdChangePassword_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim Dlg = New ParentalPasswordChange()
        Dlg.Popup(Me)
    End Sub

    Private Sub lbAvailableThemes_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lbAvailableThemes.SelectionChanged
        Dim l As ListBox = CType(sender, ListBox)
        ' SelectedValue is the selected item itself, since no value path is set, and ItemData is
        ' read late-bound from it.
        Dim selectedThemeID As String = l.SelectedValue.ItemData

        ' The theme changes at once, before Apply. Each key maps to a theme name, and the If
        ' statements run in sequence, so at most one matches.
        If (selectedThemeID = "Aero") Then EO.Wpf.ThemeManager.AppTheme = "Aero.NormalColor"
        If (selectedThemeID = "Classic") Then EO.Wpf.ThemeManager.AppTheme = "Classic"
        If (selectedThemeID = "LunaHomestead") Then EO.Wpf.ThemeManager.AppTheme = "Luna.Homestead"
        If (selectedThemeID = "LunaMetallic") Then EO.Wpf.ThemeManager.AppTheme = "Luna.Metallic"
        If (selectedThemeID = "LunaNormalColor") Then EO.Wpf.ThemeManager.AppTheme = "Luna.NormalColor"
        If (selectedThemeID = "MetroLight") Then EO.Wpf.ThemeManager.AppTheme = "Metro.Light"
        If (selectedThemeID = "Royale") Then EO.Wpf.ThemeManager.AppTheme = "Royale.NormalColor"

        Me.boolDirty = True
    End Sub

    Private Sub cmdCleanHistoryInInterval_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Both fields are checked before any deletion, and focus moves to the first invalid one.
        If Not (IsDate(txtFrom.Text)) Then
            MessageBox.Show(Me, "Field [From] must be date.", "Data validation", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtFrom.Focus()
            Exit Sub
        End If
        If Not (IsDate(txtTo.Text)) Then
            MessageBox.Show(Me, "Field [To] must be date.", "Data validation", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtTo.Focus()
            Exit Sub
        End If
        Dim dtmDateFrom = CDate(txtFrom.Text)
        Dim dtmDateTo = CDate(txtTo.Text)
        ' Visited domains go first, then visual history. The reported count covers only the visual
        ' history function, which counts both deleted database rows and image files removed in its
        ' folder sweep.
        DeleteVisitedDomainsForInterval(dtmDateFrom, dtmDateTo)
        Dim lngRecordsDeleted As Integer = DeleteVisualHistoryForInterval(dtmDateFrom, dtmDateTo)
        ' Rebuilds the start page, presumably so the deleted entries drop out of its links.
        EmptyPageWithLinks.GetInstance().BuildEmptyPage()
        Dim sMsg = CStr(lngRecordsDeleted) + " visual history entries deleted"
        MessageBox.Show(Me, sMsg, "Information", MessageBoxButton.OK, MessageBoxImage.Information)
        Dim result As MessageBoxResult = MessageBox.Show(Me, "Do you wish to delete all cookies too? (Note: all pages will be closed)", "GALNENEX", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' Process message box results 
        If result = MessageBoxResult.Yes Then
            ' Accepting closes and recreates the main window; see DeleteCoockies.
            Me.DeleteCoockies()
        End If
    End Sub

    Private Sub cmdCleanHistoryNow_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim result As MessageBoxResult = MessageBox.Show(Me, "Clean Entire History?" + vbCrLf + "All the history entries including Visual History, since the Dortelio installation will be deleted." + vbCrLf + "It can not be undone.", "Action validation", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If result = MessageBoxResult.Cancel Then Exit Sub
        ' A fixed early lower bound paired with the current time as the upper bound, so one range
        ' delete covers all recorded history. The success message is shown whatever the two delete
        ' calls return.
        Dim dtmDateFrom = CDate("2010-01-01 0:00:00")
        Dim dtmDateTo = Now()
        DeleteVisitedDomainsForInterval(dtmDateFrom, dtmDateTo)
        DeleteVisualHistoryForInterval(dtmDateFrom, dtmDateTo)
        EmptyPageWithLinks.GetInstance().BuildEmptyPage()
        MessageBox.Show(Me, "All history was deleted", "Information", MessageBoxButton.OK, MessageBoxImage.Information)
        Dim result1 As MessageBoxResult = MessageBox.Show(Me, "Do you wish to delete all cookies too? (Note: all pages will be closed)", "Action validation", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' Process message box results 
        If result1 = MessageBoxResult.Yes Then
            Me.DeleteCoockies()
        End If
    End Sub

    Private Sub chkCalendar_From_MouseMove(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles chkCalendar_From.MouseMove
        ' Focuses the calendar toggle on hover.
        chkCalendar_From.Focus()
    End Sub

    Private Sub chkCalendar_To_MouseMove(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles chkCalendar_To.MouseMove
        chkCalendar_To.Focus()
    End Sub

    Private Sub Calendar_From_SelectedDateChanged(sender As Object, e As RoutedEventArgs) Handles Calendar_From.SelectedDateChanged
        ' SelectedDate is converted to text through an implicit Date-to-String conversion in the
        ' current culture, which CDate later parses back.
        txtFrom.Text = Calendar_From.SelectedDate.Value
    End Sub

    Private Sub Calendar_To_SelectedDateChanged(sender As Object, e As RoutedEventArgs) Handles Calendar_To.SelectedDateChanged
        txtTo.Text = Calendar_To.SelectedDate.Value
    End Sub

    Private Sub Calendar_From_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Calendar_From.MouseDoubleClick
        ' Double-click closes the calendar by unchecking its toggle, so the Unchecked handler does
        ' the hiding.
        chkCalendar_From.IsChecked = False
    End Sub

    Private Sub Calendar_To_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs) Handles Calendar_To.MouseDoubleClick
        chkCalendar_To.IsChecked = False
    End Sub

    Private Sub chkCalendar_From_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkCalendar_From.Checked
        ' Seeds the calendar from the text box only when the text parses as a date; otherwise the
        ' calendar keeps its previous selection.
        If IsDate(txtFrom.Text) Then
            Calendar_From.SelectedDate = CDate(txtFrom.Text)
        End If
        Calendar_From.Visibility = Visibility.Visible
        cmdHide_Calendar_From.Visibility = Visibility.Visible
    End Sub

    Private Sub chkCalendar_From_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkCalendar_From.Unchecked
        Calendar_From.Visibility = Visibility.Hidden
        cmdHide_Calendar_From.Visibility = Visibility.Hidden
    End Sub

    Private Sub chkCalendar_To_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkCalendar_To.Checked
        If IsDate(txtTo.Text) Then
            Calendar_To.SelectedDate = CDate(txtTo.Text)
        End If
        Calendar_To.Visibility = Visibility.Visible
        cmdHide_Calendar_To.Visibility = Visibility.Visible
    End Sub

    Private Sub chkCalendar_To_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkCalendar_To.Unchecked
        Calendar_To.Visibility = Visibility.Hidden
        cmdHide_Calendar_To.Visibility = Visibility.Hidden
    End Sub

    Private Sub cmdDeleteAllSavedCookiesNow_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdDeleteAllCookiesAndTemporaryFilesNow.Click
        ' Two confirmations: OK/Cancel for the deletion, then Yes/No for closing and reopening all
        ' pages.
        Dim result As MessageBoxResult = MessageBox.Show(Me, "Delete All Saved Cookies? " + vbCrLf + "It can not be undone.", "Action validation", MessageBoxButton.OKCancel, MessageBoxImage.Question)
        If result = MessageBoxResult.Cancel Then Exit Sub
        Dim result1 As MessageBoxResult = MessageBox.Show(Me, "All pages will be closed and reopen. Continue?", "Action validation", MessageBoxButton.YesNo, MessageBoxImage.Question)
        ' Process message box results 
        If result1 = MessageBoxResult.No Then Exit Sub
        Me.DeleteCoockies()
    End Sub

    Private Sub chkDisplayCleaningSummaryAtTheEnd_CheckStateChanged(sender As Object, e As RoutedEventArgs) Handles chkDisplayCleaningSummaryAtTheEnd.CheckStateChanged
        boolDirty = True
    End Sub

    Private Sub chkRecordVisualHistoryOnTheParallelSearchForm_CheckStateChanged(sender As Object, e As RoutedEventArgs) Handles chkRecordVisualHistoryOnTheParallelSearchForm.CheckStateChanged
        boolDirty = True
    End Sub

    Private Sub chkSuppressAds_CheckStateChanged(sender As Object, e As RoutedEventArgs) Handles chkSuppressAds.CheckStateChanged
        Me.boolDirty = True
    End Sub

    Private Sub chkSendDoNotTrackRequest_CheckStateChanged(sender As Object, e As RoutedEventArgs) Handles chkSendDoNotTrackRequest.CheckStateChanged
        Me.boolDirty = True
    End Sub

    Private Sub txtNickName_TextChanged(sender As Object, e As Controls.TextChangedEventArgs) Handles txtNickName.TextChanged
        Me.boolDirty = True
    End Sub

    Private Sub cmdClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub optCookiesAndTemporaryFiles_RecordAndDelete_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optCookiesAndTemporaryFiles_RecordAndDelete.Checked
        Me.boolDirty = True
    End Sub

    Private Sub optCookiesAndTemporaryFiles_RecordAndDelete_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optCookiesAndTemporaryFiles_RecordAndDelete.Unchecked
        Me.boolDirty = True
    End Sub

    Private Sub optHistory_RecordAndDelete_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optHistory_RecordAndDelete.Checked
        Me.boolDirty = True
    End Sub

    Private Sub optHistory_RecordAndDelete_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optHistory_RecordAndDelete.Unchecked
        Me.boolDirty = True
    End Sub

    Private Sub optCookiesAndTemporaryFiles_RecordNormally_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optCookiesAndTemporaryFiles_RecordNormally.Checked
        Me.boolDirty = True
    End Sub

    Private Sub optCookiesAndTemporaryFiles_RecordNormally_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optCookiesAndTemporaryFiles_RecordNormally.Unchecked
        Me.boolDirty = True
    End Sub

    Private Sub optHistory_RecordNormally_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optHistory_RecordNormally.Checked
        Me.boolDirty = True
    End Sub

    Private Sub optHistory_RecordNormally_Unchecked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles optHistory_RecordNormally.Unchecked
        Me.boolDirty = True
    End Sub

    Private Sub cmdHide_Calendar_From_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdHide_Calendar_From.Click
        chkCalendar_From.IsChecked = False
    End Sub

    Private Sub cmdHide_Calendar_To_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdHide_Calendar_To.Click
        chkCalendar_To.IsChecked = False
    End Sub

    Private Sub rbShrink_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles rbShrink.Checked
        ' Applied immediately to the owner's tabs as a live preview; the DirectCast requires the
        ' owner to be a MainWindow and throws otherwise.
        g_s_TabsOverloadStrategy = "Shrink"

        Dim owner As MainWindow = DirectCast(Me.Owner, MainWindow)
        owner.mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Shrink

        ' If Loaded captured no brush, the window background is used as the fallback for later
        ' restoring this group's border.
        If (Me.oldBorderBrushForGbShrink Is Nothing) Then
            Me.oldBorderBrushForGbShrink = Me.Background
        End If

        gbWrapBorder.BorderBrush = oldBorderBrushForGbWrapBorder
        gbShrinkBorder.BorderBrush = Brushes.Red
        gbShrinkBorder.BorderThickness = New Thickness(1, 1, 1, 1)

        Me.boolDirty = True
    End Sub

    Private Sub rbWrap_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles rbWrap.Checked
        ' Mirror of rbShrink_Checked: sets the owner's tabs to wrap, highlights this group in red
        ' and restores the shrink group's captured border brush.
        g_s_TabsOverloadStrategy = "Wrap"

        Dim owner As MainWindow = DirectCast(Me.Owner, MainWindow)
        owner.mainTabs.TabItemOverflowStrategy = EO.Wpf.TabItemOverflowStrategy.Wrap

        If (Me.oldBorderBrushForGbWrapBorder Is Nothing) Then
            Me.oldBorderBrushForGbWrapBorder = Me.Background
        End If

        gbShrinkBorder.BorderBrush = oldBorderBrushForGbShrink
        gbWrapBorder.BorderBrush = Brushes.Red
        gbWrapBorder.BorderThickness = New Thickness(1, 1, 1, 1)

        Me.boolDirty = True
    End Sub

    Private Sub cmdToolTipFontColor_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdToolTipFontColor.Click
        Dim dlg As New Forms.ColorDialog()
        ' Seeds the dialog from the stored color. On accept, the ARGB integer is stored through a
        ' string round-trip into a Long. ChangeTooltipsSettings runs and dirty is set even on
        ' cancel.
        dlg.Color = IntColorToColorObject(g_lToolTipFontColor)
        Dim result As Forms.DialogResult = dlg.ShowDialog()
        If result <> Forms.DialogResult.Cancel Then
            g_lToolTipFontColor = CLng(dlg.Color.ToArgb.ToString)
        End If
        ChangeTooltipsSettings()
        Me.boolDirty = True
    End Sub

    Private Sub cmdToolTipBackgroundColor_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdToolTipBackgroundColor.Click
        Dim dlg As New Forms.ColorDialog()
        dlg.Color = IntColorToColorObject(g_lToolTipBackgroundColor)
        Dim result As Forms.DialogResult = dlg.ShowDialog()
        If result <> Forms.DialogResult.Cancel Then
            g_lToolTipBackgroundColor = CLng(dlg.Color.ToArgb.ToString)
        End If
        ChangeTooltipsSettings()
        Me.boolDirty = True
    End Sub

    Private Sub cmdToolTipFont_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles cmdToolTipFont.Click
        Dim dlg As New Forms.FontDialog
        ' TooltipFont is a WinForms font used to seed the dialog and is replaced only on accept;
        ' SettingsToVariables later copies its properties into the globals.
        dlg.Font = TooltipFont
        Dim result As Forms.DialogResult = dlg.ShowDialog()
        If result <> Forms.DialogResult.Cancel Then
            TooltipFont = dlg.Font
        End If
        ChangeTooltipsSettings()
        Me.boolDirty = True
    End Sub

    Private Sub rbTooltipStyleRounded_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles rbTooltipStyleRounded.Checked
        g_lToolTipStyle = 2
        ChangeTooltipsSettings()
        Me.boolDirty = True
    End Sub

    Private Sub rbTooltipStyleRectangle_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles rbTooltipStyleRectangle.Checked
        g_lToolTipStyle = 1
        ChangeTooltipsSettings()
        Me.boolDirty = True
    End Sub

    Private Sub chkDisplayTooltips_CheckStateChanged(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles chkDisplayTooltips.CheckStateChanged
        ' Writes the global directly, then syncs the tooltip services from it, so the effect is
        ' visible before Apply.
        g_boDisplayTextDescriptionsUnderButtons = chkDisplayTooltips.IsChecked.Value
        Me.SwitchTooltipsVisibility()

        boolDirty = True
    End Sub

    Friend Function DeleteVisitedDomainsForInterval(dtmFromDate As Date, dtmToDate As Date) As Boolean

        ' Errors while building or opening the connection jump to L0 and return False. The Resume
        ' Next around ExecuteNonQuery means a failed delete still returns True.
        On Error GoTo L0

        Dim myConnection2 As New OleDbConnection(g_con_string)
        myConnection2.Open()

        ' Both bounds are inclusive. Dates are embedded as culture-formatted text inside
        ' CDate(...), so the text CStr produces must be parsable by the database's CDate.
        Dim strSQL2 = "DELETE FROM [VisitedDomains] WHERE " +
                "([Date]>=CDate(""" + CStr(dtmFromDate) + """)) AND " +
                "([Date]<=CDate(""" + CStr(dtmToDate) + """))"
        Dim myCommand2 As New OleDbCommand(strSQL2, myConnection2)
        Debug.Print(strSQL2)
        On Error Resume Next
        myCommand2.ExecuteNonQuery()
        On Error GoTo 0

        myConnection2.Close()

        DeleteVisitedDomainsForInterval = True
        Exit Function

L0:
        DeleteVisitedDomainsForInterval = False
    End Function

    ''' <summary>
    ''' Two passes. First, each VisitedSites row in the date range is deleted, and the image named
    ''' after its ID (ID 42 gives 42.jpg in the visual history folder) is deleted too if its
    ''' creation time is also in range. Second, every file in that folder created within the range
    ''' is deleted. Each row and each swept file adds one to the returned count.
    ''' </summary>
    Friend Function DeleteVisualHistoryForInterval(dtmFromDate As Date, dtmToDate As Date) As Long
        Dim myConnection2 As New OleDbConnection(g_con_string)
        ' Opened before the error handler is installed, so a failure to open propagates to the
        ' caller instead of returning 0.
        myConnection2.Open()

        On Error GoTo L0

        Dim strSQL As String
        Dim l As Long
        Dim sName As String
        Dim dtmDate As Date
        Dim lngRecordsDeleted As Long = 0
        DeleteVisualHistoryForInterval = 0

        strSQL = "SELECT [ID] FROM [VisitedSites] WHERE [Date]>=CDate('" + CStr(dtmFromDate) + "') And [Date]<=CDate('" + CStr(dtmToDate) + "')"
        Dim myCommand1 As New OleDbCommand(strSQL, myConnection2)
        Dim myReader1 As OleDbDataReader = myCommand1.ExecuteReader()
        Debug.Print(strSQL)
        myCommand1.Dispose()

        If Not myReader1 Is Nothing Then
            Do While myReader1.Read()
                l = Long.Parse(myReader1.Item(0))
                sName = CStr(l)
                Dim filePath As String = g_s_Folder_Visual_History + "\" + sName + ".jpg"
                If IO.File.Exists(filePath) = True Then
                    dtmDate = System.IO.File.GetCreationTime(filePath)
                    ' Compare >= 0 and <= 0 make both ends of the range inclusive, matching the
                    ' SQL filter.
                    If (System.DateTime.Compare(dtmDate, dtmFromDate) >= 0) And (System.DateTime.Compare(dtmDate, dtmToDate) <= 0) Then
                        ' A file that cannot be deleted is skipped silently; the row below is
                        ' still deleted and counted.
                        On Error Resume Next
                        System.IO.File.Delete(filePath)
                        On Error GoTo L0
                    End If
                End If

                strSQL = "DELETE FROM [VisitedSites] WHERE ([ID]=" + sName + ")"
                Debug.Print(strSQL)
                myCommand1 = New OleDbCommand(strSQL, myConnection2)
                myCommand1.ExecuteNonQuery()
                myCommand1.Dispose()
                lngRecordsDeleted = lngRecordsDeleted + 1
            Loop
        End If
        myReader1.Close()

        myConnection2.Close()

        If Directory.Exists(g_s_Folder_Visual_History) Then
            On Error Resume Next
            ' Images removed in the first pass no longer exist here, so they are not counted
            ' twice; on any error in this sweep, execution moves on to the next statement.
            Dim directories As String() = Directory.GetFiles(g_s_Folder_Visual_History)
            Dim dir As String
            For Each dir In directories
                Dim dtmLastModified As DateTime = File.GetCreationTime(dir)
                If (System.DateTime.Compare(dtmLastModified, dtmFromDate) >= 0) And (System.DateTime.Compare(dtmLastModified, dtmToDate) <= 0) Then
                    Call File.Delete(dir)
                    lngRecordsDeleted = lngRecordsDeleted + 1
                End If
            Next
        End If

        DeleteVisualHistoryForInterval = lngRecordsDeleted
        Exit Function

L0:
        ' The error path releases the reader and connection and returns the partial count reached
        ' so far, not an error indicator.
        If Not myReader1 Is Nothing Then myReader1.Close()
        myConnection2.Close()
        DeleteVisualHistoryForInterval = lngRecordsDeleted
    End Function

    Private Sub Options_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Re-syncs the tooltip state whenever the window regains focus after its first render, for
        ' example when a dialog it opened closes.
        If m_ContentWasRendered Then
            Me.SwitchTooltipsVisibility()
        End If
    End Sub

    Private Sub Options_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' First sync after the controls exist; setting the flag afterwards lets Activated take
        ' over from here on.
        Me.SwitchTooltipsVisibility()
        m_ContentWasRendered = True
    End Sub

    Private Sub imgShrink_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgShrink.MouseDown
        ' Clicking either preview image checks its radio button, which runs the full strategy
        ' handler.
        rbShrink.IsChecked = True
    End Sub

    Private Sub imgWrap_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgWrap.MouseDown
        rbWrap.IsChecked = True
    End Sub

    Private Sub CheckIfNeedCompactDatabases()
        Dim dtmCurrentDate As Date = DateTime.Now
        Dim diffResult As TimeSpan = dtmCurrentDate - g_dtm_Database_Last_Compression_Date
        ' Example: a last compression ten days ago gives TotalDays = 10, which is at least 7, so
        ' compaction starts in the background; six days gives no action.
        If diffResult.TotalDays >= 7 Then
            CompactDatabasesAtBackground()
        End If
    End Sub

    Private Sub DeleteCoockies()
        Dim owner As MainWindow = DirectCast(Me.Owner, MainWindow)
        ' Cleared first so the Close calls below do not raise the unsaved-changes prompt.
        Me.boolDirty = False

        If (App.Instance.m_startupWindow Is Nothing) Then
            ' ClearCacheAndCookies returns a replacement main window. This dialog and the old
            ' owner close, the new window reloads the auto-saved tab group, and a new Options
            ' dialog opens on tab 1. The Options.Show call is modal, so this method does not
            ' return until that new dialog closes.
            Dim newMainWindow As MainWindow = App.Instance.ClearCacheAndCookies(owner)
            Me.Close()
            owner.Close(False)

            newMainWindow.LoadAutoSavedGroup()
            Options.Show(Application.Current.MainWindow, 1)
        Else
            ' Same sequence, but the old window's startup info is carried over, and the new dialog
            ' is owned by the new window instead of the application's main window.
            Dim newMainWindow As MainWindow = App.Instance.ClearCacheAndCookies(owner)
            Me.Close()
            newMainWindow.m_startupInfo = owner.m_startupInfo
            owner.Close(False)

            newMainWindow.LoadAutoSavedGroup()
            Options.Show(newMainWindow, 1)
        End If
    End Sub

    Private m_inSwitchTooltipsVisibility As Boolean

    ''' <summary>
    ''' Enables or disables the tooltip service on four buttons to match the global flag. The first
    ''' call always runs and sets the guard; later calls exit early when the cached state already
    ''' matches the global.
    ''' </summary>
    Public Sub SwitchTooltipsVisibility()
        If Me.m_inSwitchTooltipsVisibility Then
            If Me.m_TooltipsVisible = g_boDisplayTextDescriptionsUnderButtons Then
                Exit Sub
            End If
        Else
            Me.m_inSwitchTooltipsVisibility = True
        End If


        If (ToolTipService.GetIsEnabled(cmdToolTipBackgroundColor) <> g_boDisplayTextDescriptionsUnderButtons) Then
            ToolTipService.SetIsEnabled(cmdToolTipBackgroundColor, g_boDisplayTextDescriptionsUnderButtons)
        End If

        If (ToolTipService.GetIsEnabled(cmdToolTipFont) <> g_boDisplayTextDescriptionsUnderButtons) Then
            ToolTipService.SetIsEnabled(cmdToolTipFont, g_boDisplayTextDescriptionsUnderButtons)
        End If

        If (ToolTipService.GetIsEnabled(cmdToolTipFontColor) <> g_boDisplayTextDescriptionsUnderButtons) Then
            ToolTipService.SetIsEnabled(cmdToolTipFontColor, g_boDisplayTextDescriptionsUnderButtons)
        End If

        If (ToolTipService.GetIsEnabled(cmdTestFont) <> g_boDisplayTextDescriptionsUnderButtons) Then
            ToolTipService.SetIsEnabled(cmdTestFont, g_boDisplayTextDescriptionsUnderButtons)
        End If

        Me.m_TooltipsVisible = g_boDisplayTextDescriptionsUnderButtons
    End Sub

    Function IntColorToColorObject(ByVal intValue As Integer) As System.Drawing.Color
        ' Treats the value as 0xRRGGBB. A negative value, as ToArgb returns for an opaque color,
        ' has 2^24 added to drop the alpha byte: opaque red is -65536, and -65536 + 16777216 =
        ' 16711680 = &HFF0000, which splits into red 255, green 0, blue 0. Example: &H123456 gives
        ' red 18, green 52, blue 86.
        Dim uintValue As ULong = IIf(intValue >= 0, intValue, 2 ^ 24 + intValue)
        Dim intRed As Integer = uintValue \ &H10000
        Dim intGreen As Integer = (uintValue \ &H100) Mod &H100
        Dim intBlue As Integer = uintValue Mod &H100
        Return System.Drawing.Color.FromArgb(intRed, intGreen, intBlue)
    End Function
End Class
