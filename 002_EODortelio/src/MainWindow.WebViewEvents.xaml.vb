Imports System.Windows.Controls.Primitives
Imports EO.Wpf
Imports EO.Wpf.Dock.Docking
Imports EO.WebBrowser
Imports EO.WebBrowser.Wpf
Imports System.Security.Cryptography
Imports Sgml
Imports System.Windows
Imports DropDownButton
Imports EO.Base
Imports System.Threading
Imports System.Windows.Controls

Partial Public Class MainWindow : Inherits System.Windows.Window : Implements IMyWindow
#Region "subs"

    ''' <summary>
    ''' Selects the tab whose page owns the WebView that raised the event. The position in m_Pages
    ''' is used directly as mainTabs' index, so the two collections must stay in the same order. If
    ''' the sender matches no page, the selection is left unchanged.
    ''' </summary>
    Private Sub WebView_Activate(ByVal sender As Object, ByVal e As System.EventArgs)
        For i As Integer = 0 To m_Pages.Count - 1
            If Object.Equals(m_Pages(i).WebView, sender) Then
                mainTabs.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub
    Public Sub WebView_AfterReceiveHeaders(ByVal sender As Object, ByVal e As EO.WebBrowser.ResponseEventArgs)
    End Sub
    Public Sub WebView_BeforeSendHeaders(ByVal sender As Object, ByVal e As EO.WebBrowser.RequestEventArgs)
    End Sub
    ''' <summary>
    ''' The context menu is built by the current page's UI object, not by the page that owns sender.
    ''' Only an image under the pointer counts as media here. The menu is placed at m_mousePoint,
    ''' and mnuReferencesClick is wired as its click handler.
    ''' </summary>
    Private Sub WebView_BeforeContextMenu(ByVal sender As Object, ByVal e As EO.WebBrowser.BeforeContextMenuEventArgs)
        Dim bo_isMedia As Boolean = e.MenuInfo.MediaType = EO.WebBrowser.ContextMenuMediaType.Image
        m_CurPage.m_ui.ShowContextMenu(DirectCast(sender, EO.WebBrowser.WebView), e, New RoutedEventHandler(AddressOf mnuReferencesClick), m_mousePoint, bo_isMedia)
    End Sub
    ''' <summary>
    ''' Requests pass through the filters in a fixed order: parental control first, then ad
    ''' suppression (skipped when the request is already canceled), then the DNT headers. Last, for
    ''' main-frame loads only, the owning page is marked and its certificate type is stored.
    ''' </summary>
    Private Sub WebView_BeforeRequestLoad(ByVal sender As Object, ByVal e As BeforeRequestLoadEventArgs)
        If GlobalVariables.g_bo_ParentalControlEnabled Then
            If modMain.ParentalControl_byURL(e.Request.Url) Then
                e.Canceled = True
                GlobalVariables.g_l_Ads_Blocked += 1
                MessageBox.Show(Me, "Web page is not displayed in accordance to Parental Control settings", "Content validation", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                ' This Return keeps the ad, header and page steps from running for a request that
                ' parental control has already canceled and reported.
                Return
            End If
        End If
        If GlobalVariables.g_boSuppressAds Then
            If Not e.Canceled Then
                If modMain.SuppressAd(e.Request.Url) Then
                    e.Canceled = True
                End If
            End If
        End If

        ' The headers are added to every request that passes the check, including subresources,
        ' not only to main-frame loads.
        If GlobalVariables.g_bo_Enable_DNT Then
            'Exclude always access to Paypal, even you have enable DNT
            If Not WebViewTool.IsPayPalUrl(e.Request.Url) Then
                e.Request.Headers.Add("DNT", "1")
                e.Request.Headers.Add("GALNENEX", "1")
            End If
        Else


            Dim temp1 As String = ""
        End If
        ' Only top-level navigations update page state, so subresource requests leave
        ' m_certificateType as the last main-frame load set it. A WebView with no page in m_Pages
        ' skips this step.
        If e.Request.ResourceType = EO.WebBrowser.ResourceType.MainFrame Then
            Dim targetPage As WebPage = GetPageByWebView(DirectCast(sender, EO.WebBrowser.WebView))
            If targetPage IsNot Nothing Then
                targetPage.MarkAsNonShortcutPage()
                targetPage.m_certificateType = WebViewTool.BeforeRequestLoadHandler(Me, sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The URL is handed to the operating system's registered handler instead of being opened in
    ''' the WebView.
    ''' </summary>
    Private Sub WebView_LaunchUrl(ByVal sender As Object, ByVal e As EO.WebBrowser.LaunchUrlEventArgs)
        e.UseOSHandler = True
    End Sub
    ''' <summary>
    ''' A failed script call is only reported to debug output; nothing else reacts to it.
    ''' </summary>
    Private Sub WebView_ScriptCallDone(ByVal sender As Object, ByVal e As ScriptCallDoneEventArgs)
        If e.Call.Exception IsNot Nothing Then Debug.Print("Exception while running JavaScript")
    End Sub
    ''' <summary>
    ''' Focus moves to the WebView only when it belongs to the current tab and the window is in the
    ''' foreground, so a background tab that finishes loading does not take focus. Further work
    ''' happens in LoadCompletedThread, on a new lowest-priority thread that gets the WebView as its
    ''' argument. That work therefore runs off the WPF UI thread.
    ''' </summary>
    Private Sub WebView_LoadCompleted(ByVal sender As Object, ByVal e As EO.WebBrowser.LoadCompletedEventArgs)
        If sender.Equals(m_CurPage.WebView) Then
            If IsWindowAtForeground(Me) Then
                m_CurPage.WebView.SetFocus()
            End If
        End If
        Dim myThread As System.Threading.Thread = New System.Threading.Thread(AddressOf LoadCompletedThread)
        myThread.Priority = System.Threading.ThreadPriority.Lowest
        myThread.Start(sender)

    End Sub
    Private Sub WebView_LoadFailed(ByVal sender As Object, ByVal e As EO.WebBrowser.LoadFailedEventArgs)
        ' Failure handling is delegated, passing the WebView, the event data and this window's
        ' m_bo_InPrivate flag.
        WebViewTool.LoadFailed(DirectCast(sender, EO.WebBrowser.WebView), e, m_bo_InPrivate, False)
    End Sub
    Private Sub WebView_Closed(ByVal sender As Object, ByVal e As WebViewClosedEventArgs)
        ' The loop walks a ToList copy, so removing an item from m_WebViewsHost inside it does not
        ' break the enumeration. The conversion to WebViewItem requires every hosted DockItem to
        ' be a WebViewItem.
        For Each it As DockItem In m_WebViewsHost.Items.ToList
            Dim item As WebViewItem = it
            If Object.Equals(item.Page.WebView, sender) Then
                ' The live collection is checked again because the loop walks a copy of it.
                If m_WebViewsHost.Items.Contains(it) Then
                    m_WebViewsHost.Items.Remove(it)
                    ' The order is: remove the dock item, detach the page, then drop it from
                    ' m_Pages. When the last page goes and the window is not closing, a fresh tab
                    ' with an empty page is added, so an open window always keeps at least one
                    ' tab. m_Pages(0) is that new tab only because the list was empty before
                    ' AddTab.
                    Me.DetachPageOnClose(item.Page)
                    m_Pages.Remove(item.Page)
                    If m_Pages.Count = 0 And Not Me.m_closing Then
                        AddTab("", Nothing, True)
                        m_Pages(0).AddPageHistoryIfNeed(True, "")
                        m_Pages(0).LoadEmptyPage()
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' The message shown is always the current tab's, whichever WebView raised the event. For
    ''' example, an empty message while loading shows "Loading..." with the animation window. In
    ''' that case the status window is hidden and its text is left unchanged. An empty message while
    ''' idle hides both windows. Windows are shown only while the main window IsVisible, but hidden
    ''' regardless. Nothing changes while m_closing is set.
    ''' </summary>
    Private Sub WebView_StatusMessageChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim strMsg As String = m_CurPage.WebView.StatusMessage
        Dim showAnimation As Boolean = False
        If String.IsNullOrEmpty(strMsg) Then
            If m_CurPage.WebView.IsLoading Then
                strMsg = "Loading..."
                showAnimation = True
            Else
                strMsg = ""
            End If
        End If
        If Not m_closing Then
            If showAnimation Then
                If Me.IsVisible Then
                    Me.ShowAnimationWindow(True)
                End If
                ShowStatusMessageWindow(False)
            Else
                Me.ShowAnimationWindow(False)
                If strMsg = "" Then
                    Me.ShowStatusMessageWindow(False)
                Else
                    If Me.IsVisible Then
                        ShowStatusMessageWindow(True)
                    End If
                End If
                m_statusWindow.SetMessage(strMsg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A null source disables the command, and any Control source enables it. A source that is not
    ''' a Control makes CType throw rather than yield Nothing.
    ''' </summary>
    Public Sub CanExecuteCustomCommand(ByVal sender As Object, ByVal e As System.Windows.Input.CanExecuteRoutedEventArgs)
        Dim c As System.Windows.Controls.Control
        c = CType(e.Source, System.Windows.Controls.Control)
        If c Is Nothing Then
            e.CanExecute = False
            Return
        End If
        e.CanExecute = True
    End Sub
    Public Sub ContextMenuKeyDown(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ctx As System.Windows.Controls.ContextMenu = CType(sender, System.Windows.Controls.ContextMenu)
    End Sub
    ''' <summary>
    ''' The handler detaches itself, since WebView_Command attaches it once per FindTextWindow.
    ''' Focus then returns to the WebView the search ran in.
    ''' </summary>
    Public Sub FindTextWindow_Closed(ByVal sender As Object, ByVal e As EventArgs)
        Dim win As FindTextWindow = CType(sender, FindTextWindow)
        RemoveHandler win.Closed, AddressOf Me.FindTextWindow_Closed
        win.m_webView.SetFocus()
    End Sub

    ''' <summary>
    ''' Dispatches this window's custom command ids. The find window is centred over the main
    ''' window: with Left 100, Width 1000 and a window width of 400, its Left is 100 + (1000 - 400)
    ''' / 2 = 400. It is shown non-modally, with this window as its owner. Paste works on m_CurPage,
    ''' while Quote passes the sender's page's WebView and Domain to the current page's UI.
    ''' </summary>
    Private Sub WebView_Command(ByVal sender As Object, ByVal e As EO.WebBrowser.CommandEventArgs)
        Dim view As EO.WebBrowser.WebView = CType(sender, EO.WebBrowser.WebView)
        Dim targetPage As WebPage = GetPageByWebView(view)
        If e.CommandId = m_nFindCommand Then
            Dim win As New FindTextWindow(view)
            win.Left = Me.Left + (Me.Width - win.Width) / 2
            win.Top = Me.Top + (Me.Height - win.Height) / 2
            win.Owner = Me
            AddHandler win.Closed, AddressOf Me.FindTextWindow_Closed
            win.Show()
        ElseIf e.CommandId = m_nPasteSelectionAsHTML Then
            m_CurPage.PageQuote = m_CurPage.m_ui.m_srcQuote
            m_CurPage.QuotePaste(view, m_isMagicCopyMode)
        ElseIf e.CommandId = m_nQuoteSelection Then
            m_CurPage.m_ui.QuoteSelection(targetPage.WebView, targetPage.Domain)
        End If
    End Sub

    ''' <summary>
    ''' Each handled dialog type is answered with e.OK or e.Cancel. A prompt returns its text only
    ''' when ShowDialog gives True; closing the window any other way gives False or Nothing, which
    ''' cancels. Unload dialogs are treated like Confirm, and Yes maps to OK.
    ''' </summary>
    Private Sub WebView_JSDialog(ByVal sender As Object, ByVal e As EO.WebBrowser.JSDialogEventArgs)
        Select Case e.DialogType
            Case EO.WebBrowser.JSDialogType.Prompt
                Dim win As New JSPrompt(e)
                win.Owner = Me
                win.Message = e.MessageText
                win.Value = e.DefaultPromptText
                Dim b As Boolean? = win.ShowDialog()
                If b.HasValue AndAlso b.Value Then
                    e.OK(win.Value)
                Else
                    e.Cancel()
                End If
            Case EO.WebBrowser.JSDialogType.Alert
                MessageBox.Show(Me, e.MessageText, "JavaScript Message", MessageBoxButton.OK, MessageBoxImage.Information)
                e.OK()
            Case EO.WebBrowser.JSDialogType.Confirm, EO.WebBrowser.JSDialogType.Unload
                Dim Mssge As MessageBoxResult = MessageBox.Show(Me, e.MessageText, "JavaScript Message", MessageBoxButton.YesNo, MessageBoxImage.Information)
                If Mssge = Windows.MessageBoxResult.Yes Then

                    e.OK()
                Else
                    e.Cancel()
                End If

        End Select
    End Sub

    Private Sub WebView_BeforeDownload(ByVal sender As Object, ByVal e As EO.WebBrowser.BeforeDownloadEventArgs)
        ' Files with this extension, matched case-insensitively, download without a dialog and are
        ' never added to m_Downloads. WebView_DownloadCompleted then loads them as configuration.
        ' Every other download is tracked, gets the save dialog and opens the downloads panel.
        If e.FilePath.ToLower().EndsWith(".galnenex") Then
            e.ShowDialog = False
            Return
        End If
        m_Downloads.Add(e.Item)
        e.ShowDialog = True
        mnuDownloads_Click(Me, Nothing)
    End Sub
    Private Sub WebView_DownloadCanceled(ByVal sender As Object, ByVal e As EO.WebBrowser.DownloadEventArgs)
        ' A canceled download only leaves the active list; it never enters m_downloadHistory.
        m_Downloads.Remove(e.Item)
    End Sub
    Private Sub WebView_DownloadCompleted(ByVal sender As Object, ByVal e As EO.WebBrowser.DownloadEventArgs)
        ' A regular download moves from m_Downloads to the front of m_downloadHistory, so the
        ' history runs newest first. The whole history is then re-serialized into settings.
        ' Settings are written to disk at once only when m_EOEngine is Nothing.
        If e.Item.FullPath.ToLower().EndsWith(".galnenex") Then
            LoadConfigurationFromDownloadedFile(e.Item.FullPath)
        Else
            m_Downloads.Remove(e.Item)
            m_downloadHistory.Insert(0, New DownloadedItem(e.Item, False))
            My.Settings.DownloadHistory = DownloadHistory.Serialize(m_downloadHistory)
            If m_EOEngine Is Nothing Then
                My.Settings.Save()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Routes JavaScript extension calls by name. For demoAbout, TryCast yields Nothing when the
    ''' first argument is not a string. Each EmptyPageWithLinks_ call goes to the page that owns the
    ''' sender. A name not listed, or a WebView with no page, is ignored.
    ''' </summary>
    Private Sub WebView_JSExtInvoke(ByVal sender As Object, ByVal e As JSExtInvokeArgs)
        Dim s As String = e.FunctionName
        If s = "demoAbout" Then
            Dim param As String = TryCast(e.Arguments(0), String)
            DemoAbout(param)

        End If
        If e.FunctionName.StartsWith("EmptyPageWithLinks") Then
            Dim p As WebPage = GetPageByWebView(DirectCast(sender, EO.WebBrowser.WebView))
            If p IsNot Nothing Then
                If e.FunctionName = "EmptyPageWithLinks_oninput" Then
                    p.EmptyPageWithLinks_oninput(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onkeydown" Then
                    p.EmptyPageWithLinks_onkeydown(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onsubmit" Then
                    p.EmptyPageWithLinks_onsubmit(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onBtnA" Then
                    p.EmptyPageWithLinks_onBtnA(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onBtnB" Then
                    p.EmptyPageWithLinks_onBtnB(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onBtnE" Then
                    p.EmptyPageWithLinks_onBtnE(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onBtnG" Then
                    p.EmptyPageWithLinks_onBtnG(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onBtnW" Then
                    p.EmptyPageWithLinks_onBtnW(e)
                ElseIf e.FunctionName = "EmptyPageWithLinks_onBtnY" Then
                    p.EmptyPageWithLinks_onBtnY(e)
                End If
            End If
        End If
    End Sub

    Private Sub WebView_RequestPermissions(ByVal sender As Object, ByVal e As RequestPermissionEventArgs)


        ' The user decides here, instead of in the hint on the top of the webview, whether the website may record, access mic, camera etc. (video chats).
        If MessageBox.Show("This website asks for permission to use your camera, microphone or other devices. Allow it?", App.Name, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
            ' The answer is not remembered, so every request asks again.
            e.Allow()
        Else
            e.Deny()
        End If

    End Sub

    ''' <summary>
    ''' Engine exceptions are shown to the user unless the lowered message starts with "this
    ''' webview". For example, "This WebView ..." becomes "this webview ..." and is dropped
    ''' silently.
    ''' </summary>
    Public Sub RuntimeExceptionEventHandler(ByVal sender As Object, ByVal e As EO.Base.ExceptionEventArgs)
        If e.ErrorException.Message.ToLower.StartsWith("this webview") Then Return
        MessageBox.Show(e.ErrorException.Message, "Exception", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Sub

    Public Sub CrashDataEventHandler(ByVal sender As Object, ByVal e As EO.Base.CrashDataEventArgs)
    End Sub
    ''' <summary>
    ''' The ratio is the splitter position divided by the remaining width. For example, with
    ''' ActualWidth 1000, SplitterWidth 5 and position 300, the right width is 1000 - 40 - 5 = 955
    ''' and the ratio is about 0.314. This is Double division, so a zero right width gives Infinity
    ''' instead of an exception.
    ''' </summary>
    Private Sub mainSplitView_SplitterPositionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim positionLeft As Double = m_mainSplitView.SplitterPosition
        Dim positionRight As Double = mainTabs.ActualWidth - 40.0R - m_mainSplitView.SplitterWidth
        m_hyperTouchWindow.m_ratio = positionLeft / positionRight

    End Sub

    Private Sub InternalBookmarksPanel_DragEnter(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)

    End Sub
    Private Sub InternalBookmarksPanel_Drop(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs)

    End Sub

#End Region

End Class
