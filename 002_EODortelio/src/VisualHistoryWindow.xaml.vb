' Browses stored visited-site history: SearchDataLogic queries VisitedSites by a date range and up
' to three keywords, then fills lstVisitedSites with addresses and m_sitesIDs with the matching
' IDs at the same positions. The selected list index drives everything else. ShowScreenShotImage
' loads that row's details and its ID-named jpg, and the scrollbar scr mirrors the selection as a
' 1-based position. The back and forward labels, their hover timer and mouse hovering over the
' list all move the selection. The context menu on the list or picture reads and writes a
' per-domain AllowHttpsScreenshots choice. Instance keeps a single window, and ShowDialog must set
' MainWindow before any address can be opened through AddWebSite.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports System.IO
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel

Partial Public Class VisualHistoryWindow
    ''' <summary>
    ''' Enabled on load and after a delete, and disabled in Window_Closing.
    ''' </summary>
    Dim tmrScroll As New System.Windows.Forms.Timer

    Dim lVisitedSitesID As Long = -1
    Dim oFSO
    Dim lX As Long
    Dim lY As Long
    Private fSizeOfHttpsPicture As Long

    Public MainWindow As MainWindow

    ''' <summary>
    ''' Parallel to lstVisitedSites.Items: item i shows the address of the VisitedSites row whose ID
    ''' is m_sitesIDs(i). Both are cleared and refilled together in SearchDataLogic, and
    ''' GetSelectedSiteID depends on that alignment.
    ''' </summary>
    Private m_sitesIDs As New ArrayList
    ''' <summary>
    ''' These are positions in a context menu's Items collection, used by GetMenuItemCheckState and
    ''' SetMenuItemCheckState, so each context menu's items must sit at these positions.
    ''' </summary>
    Dim mnuOpenId As Int32 = 0
    Dim mnuDeleteId As Int32 = 1
    Dim mnuDoScreenshotId As Int32 = 2
    Dim mnuDoNotScreenshotId As Int32 = 3
    ''' <summary>
    ''' List index captured when a context menu opens. Hovering over the list moves the selection,
    ''' so menu actions use this value instead of the live selection.
    ''' </summary>
    Private m_selectedIndexOnContextMenu As Int32 = -1
    ''' <summary>
    ''' Address text captured in ProcessCOntextMenu; its domain is the key written to
    ''' AllowHttpsScreenshots.
    ''' </summary>
    Private m_contextMenuSiteAddress As String
    ''' <summary>
    ''' Last non-negative selection, restored when the selection is cleared and when the mouse
    ''' leaves the list.
    ''' </summary>
    Private m_previousSelectedItem As Int32 = -1
    ''' <summary>
    ''' Tells calendar_SelectedDatesChanged which textbox to write into: True for txtFrom, False for
    ''' txtTo.
    ''' </summary>
    Private m_calendarUpdatesDateFrom As Boolean = True
    ''' <summary>
    ''' Hover auto-scroll timer created on MouseEnter of a back or forward label; the flag below
    ''' picks the step direction.
    ''' </summary>
    Private m_timerScroll As System.Windows.Forms.Timer = Nothing
    Private m_scrollDirectionOnTimerIsBack As Boolean = True
    ''' <summary>
    ''' Control whose context menu is open; check marks are written into this control's menu.
    ''' </summary>
    Dim m_contextMenuCaller As FrameworkElement = Nothing

#Region "consts and instance"
    ''' <summary>
    ''' Single window instance handed out by Instance and reset to Nothing in Window_Closed.
    ''' </summary>
    Shared m_instance As VisualHistoryWindow = Nothing
#End Region

    ''' <summary>
    ''' Deletes the VisitedSites row at the index captured when the menu opened, then reruns
    ''' SearchData so the list and m_sitesIDs are rebuilt without it. An ID of 0 stops before any
    ''' delete. Errors up to the delete go to err_handler and are only printed. After On Error
    ''' Resume Next, failures of the delete or the refresh are passed over.
    ''' </summary>
    Private Sub MenuDelete()
        On Error GoTo err_handler

        Dim lID As Long = 0
        If lstVisitedSites.Items.Count > 0 Then
            lstVisitedSites.Focus()
            lID = m_sitesIDs(m_selectedIndexOnContextMenu)
            If lID = 0 Then Exit Sub
            Dim qry = String.Format("delete from VisitedSites where ID={0}", lID)
            On Error Resume Next
            Database.executeNonQuery(qry)
            SearchData()
            tmrScroll.Enabled = True
        End If
        Exit Sub

err_handler:
        Debug.Print(Err.Description)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Stores -1 (do not show) for the address's domain, updating an existing AllowHttpsScreenshots
    ''' row or inserting one. It sets the menu checks to the "do not" state and then redraws the
    ''' picture, which ShowScreenShotImage replaces with the placeholder image for a -1 domain. The
    ''' two screenshot items are kept mutually exclusive: a checked "do not" clears the "do" item.
    ''' </summary>
    Private Sub MenuDoNotScreenshot()

        If GetMenuItemCheckState(mnuDoNotScreenshotId) Then
            SetMenuItemCheckState(m_contextMenuCaller, mnuDoScreenshotId, False)
        End If

        If m_contextMenuSiteAddress > "" Then
            Dim sql As String
            Dim domain = common.GetUrlParts(m_contextMenuSiteAddress)
            If domain > "" Then
                ' Doubling single quotes keeps a domain containing ' inside the SQL string
                ' literal.
                Dim sqlDomain As String = Replace(domain, "'", "''")
                sql = String.Format("select top 1 * from AllowHttpsScreenshots where [Domain]='{0}'", sqlDomain)
                Dim ds As DataSet = Database.GetDataSet(sql)
                If Database.recordCount(ds) > 0 Then
                    sql = String.Format("update AllowHttpsScreenshots set AllowHttpsScreenshots=-1 where [Domain]='{0}'", sqlDomain)
                    Debug.Print(sql)
                    Database.executeNonQuery(sql)
                    SetCheckboxes(m_contextMenuCaller, False)
                Else
                    sql = String.Format("insert into AllowHttpsScreenshots ([Domain], AllowHttpsScreenshots) values ('{0}',-1)", sqlDomain)
                    Debug.Print(sql)
                    Database.executeNonQuery(sql)
                    SetCheckboxes(m_contextMenuCaller, False)
                End If
            End If
        End If
        ShowScreenShotImage()
    End Sub

    ''' <summary>
    ''' Stores 1 (allowed) for the domain, updating or inserting as in MenuDoNotScreenshot. The
    ''' selection is first reset to the row captured at menu opening, so IsItHttpsPicture checks
    ''' that row's file. Example: the menu opened on item 5 and hovering then moved the selection to
    ''' 7; the next line puts it back on 5.
    ''' </summary>
    Private Sub MenuDoScreenshot()
        lstVisitedSites.SelectedIndex = m_selectedIndexOnContextMenu
        If GetMenuItemCheckState(mnuDoScreenshotId) Then
            SetMenuItemCheckState(m_contextMenuCaller, mnuDoNotScreenshotId, False)
        End If

        If m_contextMenuSiteAddress > "" Then
            Dim sql As String
            Dim domain = common.GetUrlParts(m_contextMenuSiteAddress)
            If domain > "" Then
                Dim sqlDomain As String = Replace(domain, "'", "''")
                sql = String.Format("select top 1 * from AllowHttpsScreenshots where [Domain]='{0}'", sqlDomain)
                Dim ds As DataSet = Database.GetDataSet(sql)
                ' Shown only when the stored file has the placeholder image's dimensions.
                ' Answering No exits before any database write, check change or picture reload.
                Dim sConfirmationText = String.Format("You connected to [{0}] website via the secured (https://) protocol.", domain)
                sConfirmationText = sConfirmationText & vbNewLine & _
                    "Do you wish to save the screenshots from this web site onto your hard drive? (Screenshots may contain personal or banking information, etc.)"
                If Database.recordCount(ds) > 0 Then
                    If IsItHttpsPicture() Then
                        If MsgBox(sConfirmationText, _
                           MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                           "Confirmation required") = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                    sql = String.Format("update AllowHttpsScreenshots set AllowHttpsScreenshots=1 where [Domain]='{0}'", sqlDomain)
                    Debug.Print(sql)
                    Database.executeNonQuery(sql)
                    SetCheckboxes(m_contextMenuCaller, True)
                Else
                    If IsItHttpsPicture() Then
                        If MsgBox(sConfirmationText, _
                               MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                               "Confirmation required") = MsgBoxResult.No Then
                            Exit Sub
                        End If
                    End If
                    sql = String.Format("insert into AllowHttpsScreenshots ([Domain], AllowHttpsScreenshots) values ('{0}',1)", sqlDomain)
                    Debug.Print(sql)
                    Database.executeNonQuery(sql)
                    SetCheckboxes(m_contextMenuCaller, True)
                End If
            End If
        End If
        ShowScreenShotImage()
    End Sub

    ''' <summary>
    ''' Fills the address, text, date and title fields from the VisitedSites row of the selected ID,
    ''' then chooses the image. A domain stored as -1 gets the embedded placeholder, and any other
    ''' domain gets &lt;visual history folder&gt;\&lt;id&gt;.jpg. If no row matches the ID, the
    ''' method returns before touching the picture, so the previous image stays.
    ''' </summary>
    Private Sub ShowScreenShotImage()
        Dim isHttpsScreenshotsAllowed As Int32 = 0
        Dim showpicture As Boolean = True
        Dim id As Int32 = GetSelectedSiteID()

        ' Right-aligns lblMsg with the list's right edge. Example: list left 10, list width 300
        ' and label width 60 give a left margin of 250.
        lblMsg.Margin = New Thickness(lstVisitedSites.Margin.Left + lstVisitedSites.ActualWidth - lblMsg.ActualWidth, lblMsg.Margin.Top, lblMsg.Margin.Right, lblMsg.Margin.Bottom)
        Dim qry As String = String.Format("select * from VisitedSites where ID={0}", id)
        Dim ds As DataSet = Database.GetDataSet(qry)
        If Database.recordCount(ds) > 0 Then
            With ds.Tables(0)
                Dim r As DataRow = .Rows(0)

                If .Rows.Count > 0 Then
                    If Not String.IsNullOrEmpty(r("Address")) Then
                        txtAddress.Text = r("Address")
                    Else
                        txtAddress.Text = ""
                    End If
                    If r.IsNull("AscText") Then
                        txtContent.Text = ""
                    Else
                        txtContent.Text = r("AscText")
                    End If
                    If Not r.IsNull("Date") Then
                        lblDate.Content = DateToString(CDate(r("Date")))
                    Else
                        lblDate.Content = ""
                    End If
                    If Not r.IsNull("Description") Then
                        txtTitle.Text = r("Description")
                    Else
                        txtTitle.Text = ""
                    End If
                End If
            End With
        Else
            Exit Sub
        End If

        Dim domain = common.GetUrlParts(txtAddress.Text)
        If domain > "" Then
            ' ProcessCOntextMenu reads -1 as disallowed, 0 as no stored choice and above 0 as
            ' allowed; only -1 hides the file here.
            isHttpsScreenshotsAllowed = Database.iScreenshotIsAllowed(domain)
            If isHttpsScreenshotsAllowed = -1 Then
                showpicture = False
            Else
                showpicture = True
            End If
        End If

        If id > -1 Then
            Dim path As String = ""
            Dim needsToShowHttpsScreenshotPicture As Boolean = False
            ' When the picture is hidden, path stays "", so File.Exists fails below and the
            ' placeholder branch is taken.
            If showpicture Then
                path = GlobalVariables.g_s_Folder_Visual_History & "\" & id & ".jpg"
            Else
                needsToShowHttpsScreenshotPicture = True
            End If
            If Not File.Exists(path) Then
                ' Появилась необходимость в показе картинки-заглушки
            End If
            ' From here an error moves on to the next statement instead of stopping the method;
            ' pic.Source is cleared first so a failed load does not leave the old image.
            On Error Resume Next
            pic.Source = Nothing
            If File.Exists(path) Then
                Dim bi As New BitmapImage()
                bi.BeginInit()
                ' Because OnLoad decodes the whole stream inside EndInit, fs can be closed right
                ' after EndInit.
                bi.CacheOption = BitmapCacheOption.OnLoad ' This will release the file handle after loading
                Dim fs As New FileStream(path, FileMode.Open, FileAccess.Read)
                bi.StreamSource = fs

                bi.EndInit()
                fs.Close()
                pic.Source = bi
                ' Tag carries the ID of the shown row, or "" when nothing is shown.
                pic.Tag = id
            Else
                If needsToShowHttpsScreenshotPicture Then
                    Dim bi = ImageTools.GetResourceImageFromImages("Http screenshots.jpg")
                    pic.Source = bi
                    pic.Tag = id
                Else
                    pic.Source = Nothing
                    pic.Tag = ""
                End If
            End If
        Else
            pic.Source = Nothing
            pic.Tag = ""
        End If
    End Sub

#Region " SearchData() "
    ''' <summary>
    ''' Returns -1 when From is later than To, leaving the list untouched; otherwise it returns the
    ''' number of rows loaded. An invalid From becomes midnight today and an invalid To becomes now.
    ''' Each non-blank keyword adds an AND clause that matches AscText or Address, so every keyword
    ''' must appear in one of the two columns. Ordering by date ascending makes list order time
    ''' order, which back and forward rely on.
    ''' </summary>
    Private Function SearchDataLogic() As Int32
        Dim result As Int32 = 0  'SearchDataLogic = 0 are used to hide the scrollbar

        If Not IsDate(txtFrom.Text) Then
            txtFrom.Text = DateTime.Now.ToString("yyyy-MM-dd 00:00:00")
        End If
        If Not IsDate(txtTo.Text) Then
            txtTo.Text = Format(Now, "yyyy/MM/dd HH:mm:ss")
        End If

        Dim dtFrom As DateTime = CDate(txtFrom.Text)
        Dim dtTo As DateTime = CDate(txtTo.Text)
        If dtFrom > dtTo Then
            MessageBox.Show("[From] date is greater than [To] date!", "Action validation", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Return -1
        End If

        'Search the history table using the text in the Address, Title or content fields as keywords 
        Dim sSQL As String = _
                "select ID, [Date], [Address] from VisitedSites where [Date]>=CDate(" & Chr(34) & txtFrom.Text & Chr(34) & ") " _
                & "and [Date] <= CDate(" & Chr(34) & txtTo.Text & Chr(34) & ")"
        If Trim(txtkeyword1.Text) > "" Then
            sSQL = sSQL & " and (AscText like '%" & Replace(txtkeyword1.Text, "'", "''") & "%' or [Address] like '%" & Replace(txtkeyword1.Text, "'", "''") & "%')"
        End If
        If Trim(txtKeyword2.Text) > "" Then
            sSQL = sSQL & " and (AscText like '%" & Replace(txtKeyword2.Text, "'", "''") & "%' or [Address] like '%" & Replace(txtKeyword2.Text, "'", "''") & "%')"
        End If
        If Trim(txtKeyword3.Text) > "" Then
            sSQL = sSQL & " and (AscText like '%" & Replace(txtKeyword3.Text, "'", "''") & "%' or [Address] like '%" & Replace(txtKeyword3.Text, "'", "''") & "%')"
        End If

        sSQL = sSQL & " order by [Date] asc"
        lblPictureNumber.Content = ""
        lblMsg.Content = ""
        lblDate.Content = ""
        lstVisitedSites.Items.Clear()
        m_sitesIDs.Clear()

        Dim dsVisitedSites As DataSet = Database.GetDataSet(sSQL)
        Dim dtVisitedSites As DataTable
        If dsVisitedSites.Tables.Count > 0 Then
            dtVisitedSites = dsVisitedSites.Tables(0)
        Else
            dtVisitedSites = Nothing
        End If

        Dim iDoNotUseMe As Int32 = 0
        ' Column positions follow the select list: 0 is ID and 2 is Address.
        For Each r As DataRow In dtVisitedSites.Rows
            m_sitesIDs.Add(r(0))
            Dim s As String = CStr(r(2))
            lstVisitedSites.Items.Add(s)
        Next

        result = dtVisitedSites.Rows.Count
        Return result
    End Function
#End Region

    Public Sub New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Shows the window modelessly with Show and returns at once. It stores the owner that
    ''' AddWebSite calls ShowURL on.
    ''' </summary>
    Public Sub ShowDialog(ByRef _owner As MainWindow)

        Me.MainWindow = _owner

        Me.Show()
        Me.Focus()

    End Sub

    ''' <summary>
    ''' Focuses and returns the existing window, or creates one with the given owner. Owner is set
    ''' only on creation.
    ''' </summary>
    Public Shared Function Instance(ByVal pOwner As Window) As VisualHistoryWindow
        If Not IsNothing(m_instance) Then
            m_instance.Focus()
        Else
            m_instance = New VisualHistoryWindow()
            With m_instance
                .Owner = pOwner
            End With
        End If
        Return m_instance
    End Function

#Region "CurrentCulture-sensitive date conversion routine"
    ''' <summary>
    ''' Uses a 12-hour clock with an AM/PM designator; for example, 3:05:09 in the afternoon becomes
    ''' 03:05:09 PM.
    ''' </summary>
    Function DateToString(ByVal d As DateTime) As String
        Return d.ToString("yyyy-MM-dd hh:mm:ss tt", Globalization.CultureInfo.InvariantCulture) ' always using invariant culture, independent from OS culture
    End Function
#End Region

    ''' <summary>
    ''' Returns -1 with no selection; otherwise it returns the ID at the same index in m_sitesIDs.
    ''' </summary>
    Function GetSelectedSiteID() As Int32
        Dim iResult As Int32 = -1
        If lstVisitedSites.SelectedIndex >= 0 Then
            iResult = CInt(m_sitesIDs(lstVisitedSites.SelectedIndex))
        End If
        Return iResult
    End Function

    ''' <summary>
    ''' Starts with the range from 24 hours ago to now and runs the search.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        calendar.Visibility = Windows.Visibility.Hidden
        lblMsg.Content = ""
        lblDate.Content = ""
        lblPictureNumber.Content = ""


        txtTo.Text = DateToString(DateTime.Now)
        Dim dtFrom As DateTime = Now
        dtFrom = dtFrom.Subtract(New TimeSpan(24, 0, 0))
        txtFrom.Text = DateToString(dtFrom)
        SearchData()
        tmrScroll.Enabled = True
    End Sub

    ''' <summary>
    ''' Counts the rows Database.GetVisitedSites returns for the textbox range, shows the count in
    ''' lblMsg and, when rows exist, parses the list's SelectedValue text as an Int64 into
    ''' lVisitedSitesID.
    ''' </summary>
    Private Sub LoadVisitedSitesID()
        Dim ds As DataSet = Database.GetVisitedSites(txtFrom.Text, txtTo.Text)
        Dim ilLoop As Int32 = 0

        Dim lMsgData As Long = 0
        With ds.Tables(0)
            lMsgData = .Rows.Count
            lblMsg.Content = "Found:" & lMsgData

            If lMsgData > 0 Then
                lVisitedSitesID = Convert.ToInt64(lstVisitedSites.SelectedValue.ToString)
            End If

            lblMsg.Margin = New Thickness(lstVisitedSites.Margin.Left + lstVisitedSites.ActualWidth - lblMsg.ActualWidth, lstVisitedSites.Margin.Top, lstVisitedSites.Margin.Right, lstVisitedSites.Margin.Bottom)
            lstVisitedSites.UpdateLayout()

        End With

    End Sub

#Region " clearFields() "
    Private Sub clearFields()
        txtAddress.Text = ""
        txtContent.Text = ""
        lblDate.Content = ""
        txtTitle.Text = ""
    End Sub
#End Region

    ''' <summary>
    ''' When the selection is cleared, the previous index is restored, and that assignment raises
    ''' this event again with a valid index. scr takes the 1-based position; its ValueChanged then
    ''' selects the same index, so the two do not keep triggering each other. txtAddress is finally
    ''' set to the list text.
    ''' </summary>
    Private Sub lstVisitedSites_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles lstVisitedSites.SelectionChanged
        If lstVisitedSites.SelectedIndex <> -1 Then
            m_previousSelectedItem = lstVisitedSites.SelectedIndex
        Else
            lstVisitedSites.SelectedIndex = m_previousSelectedItem
        End If
        scr.Value = lstVisitedSites.SelectedIndex + 1
        ShowScreenShotImage()
        If lstVisitedSites.SelectedIndex >= 0 Then
            txtAddress.Text = lstVisitedSites.SelectedItem.ToString
        Else
            clearFields()
        End If

        Exit Sub
    End Sub

    'It only searches data
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdSearch.Click
        SearchData()
    End Sub

    ''' <summary>
    ''' With results, the scrollbar range is 1 to the count; with none, it is 0 to 0. Setting Value
    ''' to 1 fires scrollbarevent, which selects the first item. Both step sizes are 1, so each
    ''' scrollbar click moves one record.
    ''' </summary>
    Private Sub SearchData()
        Dim foundMsg As Int32 = SearchDataLogic()
        If foundMsg = -1 Then Exit Sub 'Not valid dates to be use for searching

        lblMsg.Content = "Found:" & foundMsg

        If foundMsg >= 1 Then
            scr.Minimum = 1
            scr.Maximum = foundMsg
            scr.Value = 1
        Else 'In case not found disable the scrollbar
            scr.Minimum = 0
            scr.Maximum = 0
            scr.Value = 0
        End If
        scr.SmallChange = 1
        scr.LargeChange = 1

        Dim th As New Thickness(lstVisitedSites.Margin.Left + lstVisitedSites.ActualWidth - lblMsg.ActualWidth, lblMsg.Margin.Top, lblMsg.Margin.Right, lblMsg.Margin.Bottom)
        lblMsg.Margin = th

        ShowScrollBarLabelText(lstVisitedSites.SelectedIndex + 1)
    End Sub

    ''' <summary>
    ''' The total is recovered from lblMsg by stripping "Found:", so lblMsg must be set first.
    ''' Example: i = 3 and "Found:12" give "3 from 12", right-aligned to the scrollbar.
    ''' </summary>
    Private Sub ShowScrollBarLabelText(ByVal i As Integer)
        lblPictureNumber.Content = i & " from " & Replace(lblMsg.Content, "Found:", "")
        Dim th As New Thickness(scr.Margin.Left + scr.ActualWidth - lblPictureNumber.ActualWidth, lblPictureNumber.Margin.Top, lblPictureNumber.Margin.Right, lblPictureNumber.Margin.Bottom)
        lblPictureNumber.Margin = th
    End Sub

    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles cmdGo.Click
        AddWebSite()
    End Sub

    Private Sub cmdSearch_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles cmdSearch.MouseMove
        cmdSearch.Focus()
    End Sub

    Private Sub Grid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.F1 Then
        End If
    End Sub

    Private Sub Grid1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        lblBack.Foreground = Brushes.Black
        lblForward.Foreground = Brushes.Black
    End Sub

    Private Sub Window_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        tmrScroll.Enabled = False
    End Sub

    ''' <summary>
    ''' Moves one record earlier unless the first is selected. The old index equals the new 1-based
    ''' position: index 4 becomes 3 and scr.Value becomes 4. Errors end the method silently.
    ''' </summary>
    Sub ButtonBack()

        On Error GoTo err_handler

        Dim lcountListBox As Long
        Dim cltList As ItemCollection = lstVisitedSites.Items

        lcountListBox = cltList.Count
        If lcountListBox > 0 And (lstVisitedSites.SelectedIndex - 1) >= 0 Then
            Dim lselectedID As Long = lstVisitedSites.SelectedIndex
            lstVisitedSites.SelectedIndex = lselectedID - 1
            Dim lID As Long = GetSelectedSiteID()

            scr.Value = lselectedID
            ShowScrollBarLabelText(lselectedID)
        End If

        Exit Sub
err_handler:
        Exit Sub

    End Sub

    Private Sub lblBack_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lblBack.MouseUp
        ButtonBack()
    End Sub

    ''' <summary>
    ''' Count &gt;= index + 2 means a next item exists. With 10 items, index 8 moves to 9 and
    ''' scr.Value becomes 10; index 9 fails the test because 10 &lt; 11.
    ''' </summary>
    Sub ButtonForward()

        On Error GoTo err_handler

        Dim lcountListBox As Long
        Dim cltList As ItemCollection = lstVisitedSites.Items

        lcountListBox = cltList.Count
        If lcountListBox > 0 And cltList.Count >= (lstVisitedSites.SelectedIndex + 2) Then
            Dim lselectedID As Long = lstVisitedSites.SelectedIndex
            lstVisitedSites.SelectedIndex = lselectedID + 1
            Dim lID As Long = GetSelectedSiteID()

            scr.Value = lselectedID + 2
            ShowScrollBarLabelText(lselectedID + 2)
        End If

        Exit Sub

err_handler:
        Exit Sub
    End Sub

    Private Sub lblForward_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lblForward.MouseUp
        ButtonForward()
    End Sub

    Private Sub lblForward_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lblForward.MouseMove
        lblForward.Foreground = Brushes.Blue
        lblBack.Foreground = Brushes.Black
    End Sub

    Private Sub lblBack_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lblBack.MouseMove
        lblBack.Foreground = Brushes.Blue
        lblForward.Foreground = Brushes.Black
    End Sub

    Private Sub lstVisitedSites_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles lstVisitedSites.KeyUp
        If e.Key = Key.Enter Then AddWebSite()
    End Sub

    Private Sub lstVisitedSites_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstVisitedSites.MouseDown
        If e.RightButton = Input.MouseButtonState.Pressed Then
        End If

    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AddWebSite()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MenuDelete()
    End Sub

    Private Sub mnuDoNotScreenshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MenuDoNotScreenshot()
    End Sub

    ''' <summary>
    ''' Reads the list's context menu whichever control opened the menu.
    ''' </summary>
    Private Function GetMenuItemCheckState(ByVal menuId As Integer) As Boolean
        Dim result As Boolean = CType(lstVisitedSites.ContextMenu.Items(menuId), MenuItem).IsChecked
        Return result
    End Function

    Private Sub SetMenuItemCheckState(ByVal ctrl As FrameworkElement, ByVal menuId As Integer, ByVal checkState As Boolean)
        CType(ctrl.ContextMenu.Items(menuId), MenuItem).IsChecked = checkState
    End Sub

    ''' <summary>
    ''' Keeps the "do" and "do not" screenshot items opposite to each other.
    ''' </summary>
    Private Sub SetCheckboxes(ByVal ctrl As FrameworkElement, ByVal isChecked As Boolean)
        SetMenuItemCheckState(ctrl, mnuDoScreenshotId, isChecked)
        SetMenuItemCheckState(ctrl, mnuDoNotScreenshotId, Not (isChecked))
    End Sub

    Private Sub mnuDoScreenshot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MenuDoScreenshot()
    End Sub

    Private Sub Pic_DblClick()
        AddWebSite()
    End Sub

    Private Sub txtFrom_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtFrom.TextChanged
        If IsDate(txtFrom.Text) Then
            Exit Sub
        End If
    End Sub

    Private Sub txtTo_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtTo.TextChanged
        If IsDate(txtTo.Text) Then
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' The trimmed text only decides whether there is an address; ShowURL receives txtAddress.Text
    ''' as typed. MainWindow must have been set by ShowDialog.
    ''' </summary>
    Private Sub AddWebSite()
        Dim sAddress As String
        sAddress = txtAddress.Text.Trim


        If sAddress = "" Then
            Exit Sub

        End If

        Me.MainWindow.ShowURL(txtAddress.Text)

    End Sub

    ''' <summary>
    ''' The placeholder is recognised by size alone: true when the ID's jpg exists and its width and
    ''' height equal those of the embedded "Https screenshots.jpg". Any error yields False, and
    ''' Using disposes the bitmap so the file is released.
    ''' </summary>
    Public Shared Function IsItHttpsPicture(ByVal id As Int32) As Boolean
        Dim sPicPath As String = GlobalVariables.g_s_Folder_Visual_History & "\" & id & ".jpg"
        Dim result As Boolean = False
        Try
            If File.Exists(sPicPath) Then
                Using screenshot As New System.Drawing.Bitmap(sPicPath)
                    Dim https = ImageTools.GetResourceImageFromImagesAsDrawingImage("Https screenshots.jpg")
                    If screenshot.Width = https.Width And screenshot.Height = https.Height Then result = True
                End Using
            End If
        Catch ex As Exception

        End Try
        Return result
    End Function

    ''' <summary>
    ''' Same size test as the shared overload for the selected row's file; errors are printed and
    ''' give False.
    ''' </summary>
    Private Function IsItHttpsPicture() As Boolean
        ' Check whether it's an https default "Screenshot are disabled" screenshot
        On Error GoTo err_handler

        Dim id As Int32 = GetSelectedSiteID()

        Dim path As String = GlobalVariables.g_s_Folder_Visual_History & "\" & id & ".jpg"
        If File.Exists(path) Then
            Dim oFSO As Object
    RestartSize:
            Dim FileInf As FileInfo = New FileInfo(path)

            Dim screenshot As New System.Drawing.Bitmap(path)
            Dim https = ImageTools.GetResourceImageFromImagesAsDrawingImage("Https screenshots.jpg")
            Dim isHttps As Boolean = (screenshot.Width = https.Width And screenshot.Height = https.Height)
            ' System.Drawing.Bitmap keeps its file locked until disposed.
            screenshot.Dispose()
            Return isHttps
        Else
            Return False
        End If
        Exit Function

err_handler:
        Debug.Print(Err.Description)
        Return False
    End Function

    ''' <summary>
    ''' Every keystroke in any keyword box reruns the full search.
    ''' </summary>
    Private Sub txtkeyword1_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtkeyword1.TextChanged
        cmdSearch_Click(sender, e)
    End Sub

    Private Sub txtKeyword2_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtKeyword2.TextChanged
        cmdSearch_Click(sender, e)
    End Sub

    Private Sub txtKeyword3_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles txtKeyword3.TextChanged
        cmdSearch_Click(sender, e)
    End Sub


    ''' <summary>
    ''' Hovering selects the item under the pointer: hit test, item container, then its index, with
    ''' the scrollbar and label kept in step. Over empty space no container is found, so the
    ''' selection stays.
    ''' </summary>
    Private Sub lstVisitedSites_MouseMove(sender As Object, e As MouseEventArgs) Handles lstVisitedSites.MouseMove

        On Error GoTo err_handler
        Dim mousePosition As Point = e.GetPosition(lstVisitedSites)
        Dim lb As ItemsControl = lstVisitedSites
        Dim obj As IInputElement = lstVisitedSites.InputHitTest(mousePosition) ' Hit testing element
        Dim container As DependencyObject = ItemsControl.ContainerFromElement(lstVisitedSites, TryCast(obj, DependencyObject))
        Dim idx As Int32 = If(container Is Nothing, -1, lstVisitedSites.ItemContainerGenerator.IndexFromContainer(container)) ' Finding item ordinal number

        If idx > -1 Then
            lstVisitedSites.SelectedIndex = idx
            scr.Value = idx + 1
            ShowScrollBarLabelText(idx + 1)
        Else
            Exit Sub
        End If


        Exit Sub
err_handler:
        Debug.Print(Err.Description)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Recording the caller makes ProcessCOntextMenu set check marks in the picture's own menu.
    ''' </summary>
    Private Sub pic_ContextMenuOpening(ByVal sender As Object, ByVal e As ContextMenuEventArgs) Handles pic.ContextMenuOpening
        m_contextMenuCaller = pic
        ProcessCOntextMenu()
    End Sub

    Private Sub pic_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles pic.MouseLeftButtonUp
        cmdGo_Click(sender, e)
    End Sub

    Private Sub txtFrom_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtFrom.KeyUp
        If e.Key = Key.Enter Then
            SearchData()
        End If
    End Sub

    Private Sub txtTo_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtTo.KeyUp
        If e.Key = Key.Enter Then
            SearchData()
        End If
    End Sub


    ''' <summary>
    ''' scr.Value is a 1-based position, so j selects index j - 1. An empty list, or a value past
    ''' the item count, only clears the label; a value of 0 from an empty search takes that branch.
    ''' </summary>
    Private Sub scrollbarevent()
        Dim j As Long = scr.Value

        If (lstVisitedSites.Items.Count <= 0) Or (lstVisitedSites.Items.Count < j) Then
            lblPictureNumber.Content = ""
        Else
            lstVisitedSites.SelectedIndex = j - 1
            ShowScrollBarLabelText(j)
        End If
    End Sub
   
    Private Sub scr_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles scr.ValueChanged
        scrollbarevent()
    End Sub

    ''' <summary>
    ''' Clearing m_instance makes the next Instance call create a fresh window.
    ''' </summary>
    Private Sub Window_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        pic.Source = Nothing ' clearing locked resources on window close
        m_instance = Nothing
    End Sub

    Private Sub lstVisitedSites_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstVisitedSites.MouseDoubleClick
        cmdGo_Click(sender, e)
    End Sub

    Private Sub lstVisitedSites_ContextMenuOpening(ByVal sender As Object, ByVal e As ContextMenuEventArgs) Handles lstVisitedSites.ContextMenuOpening
        m_contextMenuCaller = lstVisitedSites
        ProcessCOntextMenu()
    End Sub

    Private Sub lstVisitedSites_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lstVisitedSites.MouseLeave
        lstVisitedSites.SelectedIndex = m_previousSelectedItem
    End Sub

    ''' <summary>
    ''' Toggles the calendar next to the From button, preselecting the current From. The latest
    ''' selectable day is the current To.
    ''' </summary>
    Private Sub btnDateFrom_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnDateFrom.Click
        If calendar.Visibility = Windows.Visibility.Visible Then
            calendar.Visibility = Windows.Visibility.Hidden
        Else
            m_calendarUpdatesDateFrom = True
            calendar.Margin = New Thickness(calendar.Margin.Left, btnDateFrom.Margin.Top, calendar.Margin.Top, calendar.Margin.Bottom)
            calendar.SelectedDate = CDate(txtFrom.Text)
            calendar.DisplayDateStart = New Date(2000, 1, 1)
            calendar.DisplayDateEnd = CDate(txtTo.Text)
            calendar.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    Private Sub btnDateTo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnDateTo.Click
        If calendar.Visibility = Windows.Visibility.Visible Then
            calendar.Visibility = Windows.Visibility.Hidden
        Else
            m_calendarUpdatesDateFrom = False
            calendar.Margin = New Thickness(calendar.Margin.Left, btnDateTo.Margin.Top, calendar.Margin.Top, calendar.Margin.Bottom)
            calendar.SelectedDate = CDate(txtTo.Text)
            calendar.DisplayDateStart = CDate(txtFrom.Text)
            calendar.DisplayDateEnd = New Date(2100, 1, 1)
            calendar.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Only the day changes; the time of day is kept from the target textbox. Example: To at
    ''' 02:30:00 PM and a newly picked day give that day at 02:30:00 PM. The search then reruns.
    ''' </summary>
    Private Sub calendar_SelectedDatesChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles calendar.SelectedDatesChanged
        Dim sd As Date = calendar.SelectedDate.Value
        Dim td As Date
        Dim tbxTo As TextBox
        If m_calendarUpdatesDateFrom Then
            tbxTo = txtFrom
        Else
            tbxTo = txtTo
        End If
        td = CDate(tbxTo.Text)
        sd = New Date(sd.Year, sd.Month, sd.Day, td.Hour, td.Minute, td.Second)
        tbxTo.Text = DateToString(sd)
        calendar.Visibility = Windows.Visibility.Hidden

        SearchData()
    End Sub

    Private Sub lblBack_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lblBack.MouseEnter
        CreateTimerScroll(True)
    End Sub

    Private Sub lblBack_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lblBack.MouseLeave
        StopTimerScroll()
    End Sub

    Private Sub lblForward_MouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lblForward.MouseEnter
        CreateTimerScroll(False)
    End Sub

    Private Sub lblForward_MouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles lblForward.MouseLeave
        StopTimerScroll()
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Creates a new one-second timer, and each tick steps one record in the given direction.
    ''' StopTimerScroll acts on the most recently created timer, so each MouseEnter is expected to
    ''' be followed by a MouseLeave.
    ''' </summary>
    Public Sub CreateTimerScroll(ByVal directionIsBack As Boolean)
        m_scrollDirectionOnTimerIsBack = directionIsBack
        m_timerScroll = New System.Windows.Forms.Timer
        m_timerScroll.Interval = 1000
        AddHandler m_timerScroll.Tick, AddressOf TimerScrollProc
        m_timerScroll.Start()
    End Sub

    ''' <summary>
    ''' Captures the index and address for the menu actions and sets the check marks. With no
    ''' address or no domain, both items are unchecked. With a stored 0, "do" is checked unless the
    ''' file is the placeholder. Otherwise above 0 checks "do" and below 0 checks "do not".
    ''' </summary>
    Private Sub ProcessCOntextMenu()
        m_selectedIndexOnContextMenu = lstVisitedSites.SelectedIndex
        If txtAddress.Text.Length > 0 Then
            Dim urlDomain As String = common.GetUrlParts(txtAddress.Text)
            m_contextMenuSiteAddress = txtAddress.Text
            If urlDomain = "" Then
                SetMenuItemCheckState(m_contextMenuCaller, mnuDoScreenshotId, False)
                SetMenuItemCheckState(m_contextMenuCaller, mnuDoNotScreenshotId, False)
            Else
                Dim isScreenshotAllowedCheckResult As Int32 = Database.iScreenshotIsAllowed(urlDomain)
                If isScreenshotAllowedCheckResult = 0 Then
                    SetCheckboxes(m_contextMenuCaller, Not (IsItHttpsPicture()))
                Else
                    SetCheckboxes(m_contextMenuCaller, (isScreenshotAllowedCheckResult > 0))
                End If
            End If
        Else
            SetMenuItemCheckState(m_contextMenuCaller, mnuDoScreenshotId, False)
            SetMenuItemCheckState(m_contextMenuCaller, mnuDoNotScreenshotId, False)
        End If
    End Sub

    Public Sub StopTimerScroll()
        m_timerScroll.Stop()
        RemoveHandler m_timerScroll.Tick, AddressOf TimerScrollProc
        m_timerScroll.Dispose()
    End Sub

    ''' <summary>
    ''' Runs on each timer tick, stepping back or forward according to the direction stored by
    ''' CreateTimerScroll.
    ''' </summary>
    Public Sub TimerScrollProc(ByVal sender As Object, ByVal e As EventArgs)
        If m_scrollDirectionOnTimerIsBack Then
            ButtonBack()
        Else
            ButtonForward()
        End If
    End Sub
End Class
