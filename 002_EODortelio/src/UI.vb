' Builds and shows a custom WPF context menu for an EO.WebBrowser view and carries out the command
' picked from it. A right-click enters through ShowContextMenu or
' ShowContextMenuWithoutReferences. These clear the browser's own menu, record the mouse point and
' menu info, and queue a script in the page. The script answers through the JSExtInvoke event with
' whether the focused element can take a paste and which image lies under the pointer, and only
' then are the items built and the menu opened. Handlers forward to the view's ExecCommand, to
' ExportManager with a per-format export object, or to the hosting window through IMyWindow.
Imports EO.WebBrowser

Public Class UI

    ''' <summary>
    ''' Created on the first QuoteSelection call and reused afterwards; each quote overwrites its
    ''' domain, source URL, time and visible-mode flag.
    ''' </summary>
    Public m_srcQuote As Quote

    Private m_export As ExportManager
    Private m_window As System.Windows.Window
    Private m_myWindow As IMyWindow
    ''' <summary>
    ''' Set from the page script's canUsePaste answer for each menu and read when the items are
    ''' built to decide whether Paste appears.
    ''' </summary>
    Private m_needPasteMenuItem As Boolean = True
    ''' <summary>
    ''' Address of the image under the pointer, or empty when the menu was not opened over an image
    ''' or the script found none there; it decides whether image items appear, what Copy does and
    ''' which path the save dialog takes.
    ''' </summary>
    Private m_imageURL As String = ""
    ''' <summary>
    ''' Replaced by a new ContextMenu on every right-click in CreateContextMenu; most Add methods
    ''' append straight to this field rather than to their menu argument.
    ''' </summary>
    Private m_menu As System.Windows.Controls.ContextMenu
    ''' <summary>
    ''' Chosen by which Show method was called; the handler in m_referencesClick is attached only
    ''' while this is True.
    ''' </summary>
    Private m_useReferencesMenuItem As Boolean = True
    Private m_referencesClick As System.Windows.RoutedEventHandler = Nothing
    ''' <summary>
    ''' Kept from the browser's event so the spell-check suggestions can still be read later, when
    ''' the script's answer arrives and the items are built.
    ''' </summary>
    Private m_menuInfo As EO.WebBrowser.ContextMenuInfo
    ''' <summary>
    ''' Pointer position written into the page script, which compares it with image bounding
    ''' rectangles, so it must be in the view's client coordinates.
    ''' </summary>
    Private m_mousePoint As New System.Drawing.Point
    Private m_isOverImage As Boolean = False
    ''' <summary>
    ''' True from queuing the page script until its ShowContextMenu answer is handled, so an
    ''' unrequested or repeated script call cannot build a second menu.
    ''' </summary>
    Private m_menuPending As Boolean = False

    ''' <summary>
    ''' UI-thread dispatcher; the delayed copy thread posts its clipboard work back through it
    ''' because WPF clipboard calls need that thread.
    ''' </summary>
    Private m_dispatcher As System.Windows.Threading.Dispatcher

    ''' <summary>
    ''' Subscribes to the view's script callbacks; pass the same view to Unload later, or the view
    ''' keeps this object reachable and keeps calling it.
    ''' </summary>
    Public Sub New(ByVal export As ExportManager, ByVal wnd As System.Windows.Window, ByVal mywnd As IMyWindow, ByVal webView As WebView, ByVal dispatcher As System.Windows.Threading.Dispatcher)
        m_export = export
        m_window = wnd
        m_myWindow = mywnd
        m_dispatcher = dispatcher

        AddHandler webView.JSExtInvoke, AddressOf Me.WebView_JSExtInvoke
    End Sub

    Public Sub Unload(ByVal webView As WebView)
        RemoveHandler webView.JSExtInvoke, AddressOf Me.WebView_JSExtInvoke
    End Sub

    Private Sub AddAddToBookmarksMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Add to Bookmarks"
        AssignIconToMenuItem(item, "2_add_to_group.ico")
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuAddToBookmarksClick))
        menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Puts a separator first so Close stands apart at the bottom of the menu.
    ''' </summary>
    Private Sub AddCloseMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        AddSeparatorMenuItem(menu)

        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Close"
        AssignIconToMenuItem(item, "31 Close.ico")
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuCloseClick))
        Dim command As New System.Windows.Input.RoutedCommand
        menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' The Copy item decides at click time between the page command and copying the image, based on
    ''' m_imageURL.
    ''' </summary>
    Public Sub AddCopyMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Copy"
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuCopyClick))
        m_menu.Items.Add(item)
    End Sub

    Public Sub AddQuoteSelectionMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Quote selection"
        AssignIconToMenuItem(item, "13 Quoter.ico")
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuQuoteSelectionClick))
        menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Adds the item only when the script reported an image under the pointer; AddOpenImageInNewTab
    ''' uses the same test.
    ''' </summary>
    Public Sub AddSaveImageMenu(ByVal menu As System.Windows.Controls.ContextMenu)
        If m_imageURL <> "" Then
            Dim item As New System.Windows.Controls.MenuItem
            item.Header = "Save image as:"
            item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuDownloadImageClick))
            m_menu.Items.Add(item)
        End If
    End Sub

    Public Sub AddSeparatorMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        m_menu.Items.Add(New System.Windows.Controls.Separator)
    End Sub

    ''' <summary>
    ''' Groups five selection formats as sub-items of one parent; each sub-item hands a different
    ''' export object to ExportManager.
    ''' </summary>
    Public Sub AddSaveSelectionMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem

        item = New System.Windows.Controls.MenuItem
        item.Header = "Save selection as:"
        AssignIconToMenuItem(item, "export selection.ico")
        Dim subItem As New System.Windows.Controls.MenuItem
        subItem.Header = ".PDF document"
        AssignIconToMenuItem(subItem, "Export2PDF.ico")
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuSaveSelectionAsPDFClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "MS Word document (experimental feature)"
        AssignIconToMenuItem(subItem, "26 Export.ico")
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuSaveSelectionAsDocClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "Export selection to .RTF"
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuExportSelectionToRTFClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "Export selection to .HTML"
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuExportSelectionToHTMLClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "Export selection to .TXT"
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuExportSelectionToTXTClick))
        item.Items.Add(subItem)

        m_menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Same layout as the selection submenu, but every sub-item exports the whole page.
    ''' </summary>
    Public Sub AddSavePageMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem

        item = New System.Windows.Controls.MenuItem
        item.Header = "Save page as:"
        AssignIconToMenuItem(item, "export fullpage.ico")
        Dim subItem As New System.Windows.Controls.MenuItem
        subItem.Header = ".PDF document"
        AssignIconToMenuItem(subItem, "Export2PDF.ico")
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuSavePageAsPDFClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "MS Word document (experimental feature)"
        AssignIconToMenuItem(subItem, "26 Export.ico")
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuSavePageAsDocClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "Export page to .RTF"
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuExportPageToRTFClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "Export page to .HTML"
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuExportPageToHTMLClick))
        item.Items.Add(subItem)

        subItem = New System.Windows.Controls.MenuItem
        subItem.Header = "Export page to .TXT"
        subItem.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuExportPageToTXTClick))
        item.Items.Add(subItem)

        m_menu.Items.Add(item)
    End Sub

    Public Sub AddOpenQuotesFolderMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Open folder with quotes and saved files"
        AssignIconToMenuItem(item, "3 Open group.ico")
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuOpenQuotesFolderClick))
        m_menu.Items.Add(item)
    End Sub

    Private Sub AddOpenImageInNewTab(ByVal menu As System.Windows.Controls.ContextMenu)
        If m_imageURL <> "" Then
            Dim item As New System.Windows.Controls.MenuItem
            item.Header = "Open image in new tab"
            item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuOpenImageInNewTabClick))
            m_menu.Items.Add(item)
        End If
    End Sub

    Public Sub AddPasteMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Paste"
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuPasteClick))
        m_menu.Items.Add(item)
    End Sub

    Public Sub AddPrintMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Print"
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuPrintClick))
        m_menu.Items.Add(item)
    End Sub

    Public Sub AddScreenshotPageMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "Screenshot page"
        AssignIconToMenuItem(item, "15 Screenshot.ico")
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuScreenshotPageClick))
        ' A right-button release on this item opens the screenshots folder instead of taking the
        ' screenshot; that handler marks the event handled.
        item.AddHandler(System.Windows.UIElement.PreviewMouseRightButtonUpEvent, New System.Windows.RoutedEventHandler(AddressOf MenuScreenshotPageOpenDirectory))

        m_menu.Items.Add(item)
    End Sub

    Public Sub AddReferencesMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "References"
        AssignIconToMenuItem(item, "17 External references.ico")
        ' Uses the handler supplied to ShowContextMenu; this method is reached only while
        ' m_useReferencesMenuItem is True.
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, m_referencesClick)
        m_menu.Items.Add(item)
    End Sub

    Public Sub AddViewSourceMenuItem(ByVal menu As System.Windows.Controls.ContextMenu)
        Dim item As New System.Windows.Controls.MenuItem
        item.Header = "View source"
        item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf MenuViewSourceClick))

        m_menu.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Shared start of both Show methods: it stores what the later script answer will need, swaps
    ''' in an empty WPF menu and queues the page query, so the menu opens only once JSExtInvoke
    ''' receives the answer.
    ''' </summary>
    Private Sub CreateContextMenu(ByVal webView As EO.WebBrowser.WebView, ByVal e As EO.WebBrowser.BeforeContextMenuEventArgs, ByVal mousePoint As System.Drawing.Point, ByVal isOverImage As Boolean)
        m_mousePoint = mousePoint
        m_isOverImage = isOverImage

        ' Clear the original menu items.
        e.Menu.Items.Clear()

        m_menu = New System.Windows.Controls.ContextMenu
        ' Reset to the default until the script reports on the focused element.
        m_needPasteMenuItem = True
        m_menuInfo = e.MenuInfo
        ' Must be set before the script is queued, or WebView_JSExtInvoke ignores the answer.
        m_menuPending = True
        DelayedShowContextMenu(webView)
    End Sub

    ''' <summary>
    ''' Runs from WebView_JSExtInvoke after the page answers, and depends on m_menu, m_menuInfo,
    ''' m_needPasteMenuItem and m_imageURL set for the current click.
    ''' </summary>
    Public Sub CreateContextMenuFromJSCall()
        AddCopyMenuItem(m_menu)
        If m_needPasteMenuItem Then
            AddPasteMenuItem(m_menu)
        End If
        ' The separator after the image items is added only when those items were added, so no two
        ' separators end up adjacent.
        AddSeparatorMenuItem(m_menu)
        AddSaveImageMenu(m_menu)
        AddOpenImageInNewTab(m_menu)
        If m_imageURL <> "" Then
            AddSeparatorMenuItem(m_menu)
        End If
        AddQuoteSelectionMenuItem(m_menu)
        AddSeparatorMenuItem(m_menu)
        AddSaveSelectionMenuItem(m_menu)
        AddSeparatorMenuItem(m_menu)
        AddSavePageMenuItem(m_menu)
        AddSeparatorMenuItem(m_menu)
        AddScreenshotPageMenuItem(m_menu)
        AddSeparatorMenuItem(m_menu)
        AddPrintMenuItem(m_menu)
        AddOpenQuotesFolderMenuItem(m_menu)
        AddSeparatorMenuItem(m_menu)
        AddViewSourceMenuItem(m_menu)
        If m_useReferencesMenuItem Then
            AddReferencesMenuItem(m_menu)
        End If
        ' Adds nothing unless the browser supplied spelling suggestions for this click.
        AddSpellCheckMenuItems(m_menu, m_menuInfo)
        AddAddToBookmarksMenuItem(m_menu)
        AddCloseMenuItem(m_menu)
        m_menu.IsOpen = True
    End Sub

    ''' <summary>
    ''' Returns the control's top-left corner: relative to the window when it is maximized,
    ''' otherwise shifted by the window's position. Example: a control at (10, 20) in a window with
    ''' Left 100 and Top 50 gives (110, 70), while a maximized window gives (10, 20).
    ''' </summary>
    Public Shared Function GetCtrlTopLeftPoint(ByVal wnd As System.Windows.Window, ByVal ctrl As System.Windows.FrameworkElement) As System.Windows.Point
        Dim ctrlTopLeft As New System.Windows.Point
        ctrlTopLeft = ctrl.TranslatePoint(New System.Windows.Point(0.0, 0.0), wnd)
        If wnd.WindowState <> System.Windows.WindowState.Maximized Then
            ctrlTopLeft.X = ctrlTopLeft.X + wnd.Left
            ctrlTopLeft.Y = ctrlTopLeft.Y + wnd.Top
        End If
        Return ctrlTopLeft
    End Function

    ''' <summary>
    ''' The suggestion at position i gets handler SpellCheck(i), which sends command 200 + i to the
    ''' view, so the item order must match the order of menuInfo.Suggestions.
    ''' </summary>
    Public Sub AddSpellCheckMenuItems(ByVal menu As System.Windows.Controls.ContextMenu, ByVal menuInfo As EO.WebBrowser.ContextMenuInfo)
        Dim i As Integer = 0
        If menuInfo.Suggestions.Length > 0 Then
            Dim clickFuncs(5) As System.Windows.RoutedEventHandler
            clickFuncs(0) = New System.Windows.RoutedEventHandler(AddressOf SpellCheck0)
            clickFuncs(1) = New System.Windows.RoutedEventHandler(AddressOf SpellCheck1)
            clickFuncs(2) = New System.Windows.RoutedEventHandler(AddressOf SpellCheck2)
            clickFuncs(3) = New System.Windows.RoutedEventHandler(AddressOf SpellCheck3)
            clickFuncs(4) = New System.Windows.RoutedEventHandler(AddressOf SpellCheck4)

            menu.Items.Add(New System.Windows.Controls.Separator)
            Dim item As New System.Windows.Controls.MenuItem
            item.Header = "Spell check:"
            AssignIconToMenuItemFromImages(item, "spellcheck2.png")
            ' The header item only explains usage through a message box; the suggestions below it
            ' perform the replacement.
            item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf SpellCheckMessage))
            menu.Items.Add(item)
            For Each suggestion As String In menuInfo.Suggestions
                item = New System.Windows.Controls.MenuItem
                item.Header = suggestion
                item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, clickFuncs(i))
                menu.Items.Add(item)
                i = i + 1
            Next

            item = New System.Windows.Controls.MenuItem
            item.Header = "Add phrase to dictionary"
            item.AddHandler(System.Windows.Controls.MenuItem.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf AddPhraseToDictionary))
            menu.Items.Add(item)
        End If
    End Sub

    Private Sub SpellCheckMessage(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        System.Windows.MessageBox.Show("Click the correctly spelled word below to replace the misspelled word", App.Name, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information)
    End Sub

    ''' <summary>
    ''' Handlers 0 to 4 differ only in the command number they send: 200 through 204, matching the
    ''' suggestion's position.
    ''' </summary>
    Private Sub SpellCheck0(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(200)
    End Sub

    Private Sub SpellCheck1(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(201)
    End Sub

    Private Sub SpellCheck2(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(202)
    End Sub

    Private Sub SpellCheck3(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(203)
    End Sub

    Private Sub SpellCheck4(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(204)
    End Sub

    Private Sub AddPhraseToDictionary(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(206)
    End Sub

    ''' <summary>
    ''' Stores the References handler before building, because AddReferencesMenuItem reads it from
    ''' the field rather than from a parameter.
    ''' </summary>
    Public Sub ShowContextMenu(ByVal webView As EO.WebBrowser.WebView, ByVal e As EO.WebBrowser.BeforeContextMenuEventArgs, ByVal referencesClick As System.Windows.RoutedEventHandler, ByVal mousePoint As System.Drawing.Point, ByVal isOverImage As Boolean)
        m_useReferencesMenuItem = True
        m_referencesClick = referencesClick
        CreateContextMenu(webView, e, mousePoint, isOverImage)
    End Sub

    ''' <summary>
    ''' Leaves m_referencesClick untouched; the False flag alone keeps the References item out.
    ''' </summary>
    Public Sub ShowContextMenuWithoutReferences(ByVal webView As EO.WebBrowser.WebView, ByVal e As EO.WebBrowser.BeforeContextMenuEventArgs, ByVal mousePoint As System.Drawing.Point, ByVal isOverImage As Boolean)
        m_useReferencesMenuItem = False
        CreateContextMenu(webView, e, mousePoint, isOverImage)
    End Sub

    Private Sub MenuAddToBookmarksClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        App.Instance.m_bookmarksLogic.AddSiteToBookmarks(m_myWindow.GetWebControl())
    End Sub

    Public Sub MenuCopyClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' With no image under the pointer the view command runs; otherwise the image at m_imageURL
        ' is put on the clipboard.
        If m_imageURL = "" Then
            m_myWindow.GetWebView.ExecCommand(113)
        Else
            ImageTools.LoadImageToClipboard(m_imageURL)
        End If

    End Sub

    Public Sub MenuDownloadImageClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim fileName As String = m_imageURL
        ' A data: URL has no usable file name, so it falls back to "image", which becomes
        ' "image.jpg" below.
        If fileName.StartsWith("data:") Then
            fileName = "image"
        Else
            fileName = fileName.Split("?"c, "#"c)(0)
        End If
        ' When no slash is present LastIndexOf returns -1, so the Substring call keeps the whole
        ' name.
        Dim lastIdx As Integer = fileName.LastIndexOf("/")
        fileName = fileName.Substring(lastIdx + 1)

        Dim dialog As New Microsoft.Win32.SaveFileDialog
        If fileName.EndsWith(".cf.webp") Then
            Dim idx As Integer = fileName.LastIndexOf(".cf.webp")
            fileName = fileName.Substring(0, idx)
        End If
        Dim ext As String = System.IO.Path.GetExtension(fileName)
        If ext = "" Then
            fileName = fileName & ".jpg"
        End If
        dialog.FileName = fileName
        dialog.DefaultExt = ".*"
        dialog.InitialDirectory = GlobalVariables.g_s_Folder_Quotes
        dialog.Filter = "All files (*.*)|*.*"
        If dialog.ShowDialog() = True Then
            ' Embedded images are decoded locally because there is nothing to download; other
            ' data: URLs still go to the downloader.
            If m_imageURL.StartsWith("data:image") Then
                Dim s As String = "base64,"
                Dim idx As Integer = m_imageURL.IndexOf(s)
                Dim bytes As Byte()
                ' Base64 payloads start after the "base64," marker; without the marker the text
                ' after the first comma is percent-decoded and written as UTF-8 bytes.
                If idx >= 0 Then
                    m_imageURL = m_imageURL.Substring(idx + s.Length)
                    bytes = Convert.FromBase64String(m_imageURL)
                Else
                    bytes = System.Text.Encoding.UTF8.GetBytes(Uri.UnescapeDataString(m_imageURL.Substring(m_imageURL.IndexOf(",") + 1)))
                End If
                Dim stream = IO.File.Create(dialog.FileName)

                stream.Write(bytes, 0, bytes.Length)

                stream.Close()
            Else
                ' Remote images are fetched by the view itself into the chosen path.
                m_myWindow.GetWebView.Download(m_imageURL, dialog.FileName)
            End If

        End If
    End Sub

    Private Sub MenuOpenImageInNewTabClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.OpenImageInNewTab(m_imageURL)
    End Sub

    Private Sub MenuPasteClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(114)
    End Sub

    ''' <summary>
    ''' In magic copy mode on MainWindow only the view command runs; every other case goes through
    ''' QuoteSelection with its clipboard save and restore.
    ''' </summary>
    Public Sub MenuQuoteSelectionClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim justCopy As Boolean = True

        ' An exact type comparison, so a window of a type derived from MainWindow takes the
        ' QuoteSelection path.
        If m_window.GetType = GetType(MainWindow) Then
            Dim mainWindow As MainWindow = CType(m_window, MainWindow)
            If mainWindow.m_isMagicCopyMode Then
                m_myWindow.GetWebView.ExecCommand(113)
                justCopy = False
            End If
        End If

        If justCopy Then
            QuoteSelection(m_myWindow.GetWebView, m_myWindow.GetWebControl.Domain)
        End If
    End Sub

    ''' <summary>
    ''' The selection PDF and Word exports, and the page PDF export, also receive the page's domain;
    ''' the other export classes get only the window, view and manager.
    ''' </summary>
    Public Sub MenuSaveSelectionAsPDFClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportSelectionAsPDF(m_window, m_myWindow, m_myWindow.GetWebView(), m_myWindow.GetWebControl.Domain, m_export))
    End Sub

    Public Sub MenuSaveSelectionAsDocClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportSelectionAsDoc(m_window, m_myWindow, m_myWindow.GetWebView(), m_myWindow.GetWebControl.Domain, m_export))
    End Sub

    Public Sub MenuExportSelectionToRTFClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportSelectionAsRTF(m_window, m_myWindow, m_myWindow.GetWebView, m_export))
    End Sub

    Public Sub MenuExportSelectionToHTMLClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportSelectionAsHTML(m_window, m_myWindow, m_myWindow.GetWebView, m_export))
    End Sub

    Public Sub MenuExportSelectionToTXTClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportSelectionAsTXT(m_window, m_myWindow, m_myWindow.GetWebView, m_export))
    End Sub

    Public Sub MenuSavePageAsPDFClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportPageAsPDF(m_window, m_myWindow, m_myWindow.GetWebView, m_myWindow.GetWebControl.Domain, m_export))
    End Sub

    Public Sub MenuSavePageAsDocClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportPageAsDoc(m_window, m_myWindow, m_myWindow.GetWebView(), m_export))
    End Sub


    Public Sub MenuExportPageToRTFClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportPageAsRTF(m_window, m_myWindow, m_myWindow.GetWebView(), m_export))
    End Sub

    Public Sub MenuExportPageToHTMLClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportPageAsHTML(m_window, m_myWindow, m_myWindow.GetWebView(), m_export))
    End Sub

    Public Sub MenuExportPageToTXTClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportPageAsTXT(m_window, m_myWindow, m_myWindow.GetWebView(), m_export))
    End Sub

    Public Sub MenuScreenshotPageClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_export.Export(m_myWindow.GetWebView, New ExportPageAsImage(m_window, m_myWindow, m_myWindow.GetWebView(), m_export))
    End Sub

    Public Sub MenuScreenshotPageOpenDirectory(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Runs when the right button is released over the Screenshot item; marking the event
        ' handled stops it from routing further.
        System.Diagnostics.Process.Start("explorer.exe", "/root," & GlobalVariables.g_s_Folder_My_Screenshots)
        e.Handled = True
    End Sub

    Public Sub MenuPrintClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(131)
    End Sub

    Public Sub MenuOpenQuotesFolderClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OpenQuotesFolder()
    End Sub

    Public Sub MenuViewSourceClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        m_myWindow.GetWebView.ExecCommand(132)
    End Sub

    Public Sub MenuCloseClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub

    ''' <summary>
    ''' Icon is typed as Object, so setting Source here is a late-bound call;
    ''' AssignIconToMenuItemFromImages builds the image first and avoids that.
    ''' </summary>
    Public Sub AssignIconToMenuItem(ByVal menuItem As System.Windows.Controls.MenuItem, ByVal iconName As String)
        menuItem.Icon = New System.Windows.Controls.Image
        menuItem.Icon.Source = ImageTools.GetResourceBitmapImage(iconName)
    End Sub

    Public Sub AssignIconToMenuItemFromImages(ByVal menuItem As System.Windows.Controls.MenuItem, ByVal iconName As String)
        Dim img As New System.Windows.Controls.Image
        img.Source = ImageTools.GetResourceImageFromImages(iconName)
        menuItem.Icon = img
    End Sub

    Public Sub OpenQuotesFolder()
        System.Diagnostics.Process.Start("explorer.exe", GlobalVariables.g_s_Folder_Quotes)
    End Sub

    Public Sub OpenImagesFolder()
        System.Diagnostics.Process.Start("explorer.exe", GlobalVariables.g_s_Folder_My_Screenshots)
    End Sub

    ''' <summary>
    ''' Carries the saved clipboard and the page address across to the delayed copy thread, whose
    ''' start routine accepts a single object.
    ''' </summary>
    Public Class DelayedCopyParam
        Public clipboardState As ClipboardState
        Public source As String
    End Class

    ''' <summary>
    ''' Queues a script whose only job is to call back through eoWebBrowser.extInvoke with two
    ''' values: whether paste makes sense, and an image address or an empty string.
    ''' </summary>
    Public Sub DelayedShowContextMenu(ByRef webView As WebView)
        Dim m_comparisonFlag As Boolean = True

        Dim js As String
        ' canUsePaste returns true only for a focused input, textarea, iframe or content-editable
        ' div, and false when nothing has focus.
        js = "function canUsePaste()" & vbNewLine
        js = js & "{" & vbNewLine
        js = js & "   if ( document.activeElement == null)" & vbNewLine
        js = js & "       return false;" & vbNewLine
        js = js & "   else" & vbNewLine
        js = js & "   {" & vbNewLine
        js = js & "       var s = document.activeElement.tagName.toLowerCase();" & vbNewLine
        js = js & "       console.log(s);" & vbNewLine
        js = js & "       if (s == ""input"" || s == ""textarea"")" & vbNewLine
        js = js & "           return true;" & vbNewLine
        js = js & "       else if (s == ""iframe"")" & vbNewLine
        js = js & "           return true;" & vbNewLine
        js = js & "       else if ( s == ""div"")" & vbNewLine
        js = js & "            if (document.activeElement.isContentEditable) " & vbNewLine
        js = js & "                return true;" & vbNewLine
        js = js & "   }" & vbNewLine
        js = js & "   return false;" & vbNewLine
        js = js & "}" & vbNewLine

        ' The image search is included only when the caller reported the pointer over an image;
        ' otherwise the second value is always empty.
        If m_isOverImage Then
            js = js & "function GetImagePath()" & vbNewLine
            js = js & "{" & vbNewLine
            js = js & "   var images = document.images;" & vbNewLine
            js = js & "   for (var i=0; i<images.length; i++)" & vbNewLine
            js = js & "   {" & vbNewLine
            js = js & "        var rect = images[i].getBoundingClientRect();" & vbNewLine
            ' The point's coordinates are written into the script as number literals and tested
            ' against each image's bounding rectangle; the first image that contains the point
            ' wins.
            js = js & "        if ( " & m_mousePoint.X.ToString() & " >= rect.left && " & m_mousePoint.X.ToString() & " <= rect.right && "
            js = js & "            " & m_mousePoint.Y.ToString() & " >= rect.top && " & m_mousePoint.Y.ToString() & " <= rect.bottom )" & vbNewLine
            js = js & "        {" & vbNewLine
            js = js & "           return images[i].src;" & vbNewLine
            js = js & "        }" & vbNewLine
            js = js & "   }" & vbNewLine
            js = js & "   return """";" & vbNewLine
            js = js & "}" & vbNewLine
            js = js & "eoWebBrowser.extInvoke(""ShowContextMenu"", [canUsePaste(), GetImagePath()]);" & vbNewLine
        Else
            js = js & "eoWebBrowser.extInvoke(""ShowContextMenu"", [canUsePaste(), """"]);" & vbNewLine
        End If
        ' Queued rather than run at once, so the answer arrives later through WebView_JSExtInvoke.
        webView.QueueScriptCall(js)
    End Sub

    ''' <summary>
    ''' Fills the shared quote record, saves the clipboard, copies through the view, then leaves the
    ''' delayed thread to pass any HTML on to the window and restore the clipboard.
    ''' </summary>
    Public Sub QuoteSelection(ByVal webView As EO.WebBrowser.WebView, ByVal domain As String)
        Dim doQuote As Boolean = False

        If m_srcQuote Is Nothing Then
            m_srcQuote = New Quote()
        End If
        m_srcQuote.m_domain = domain
        m_srcQuote.m_source = webView.Url
        m_srcQuote.m_date = DateTime.Now
        m_srcQuote.m_isVisibleMode = True

        Dim justCopy As Boolean = False
        justCopy = True

        ' The user's clipboard is saved first because the copy command below overwrites it;
        ' DelayedCopyThread2 restores it.
        Dim state = New ClipboardState()
        state.Save()
        webView.ExecCommand(113)
        RunDelayedCopy(state, webView.Url)


        If Not justCopy Then
            m_srcQuote.m_isMagicCopyMode = False
            doQuote = True
        End If


    End Sub

    Event MagicCopyEvent()

    ''' <summary>
    ''' Uses a separate lowest-priority thread so the one-second wait does not block the UI thread.
    ''' </summary>
    Private Sub RunDelayedCopy(ByVal clipboardState As ClipboardState, ByVal source As String)
        Dim copyThread As New Threading.Thread(AddressOf DelayedCopyThread)
        copyThread.Priority = Threading.ThreadPriority.Lowest
        Dim param As New DelayedCopyParam
        param.clipboardState = clipboardState
        param.source = source
        copyThread.Start(param)
    End Sub

    ''' <summary>
    ''' The one-second sleep gives the view's copy time to reach the clipboard before it is checked.
    ''' </summary>
    Private Sub DelayedCopyThread(ByVal param As DelayedCopyParam)
        Threading.Thread.Sleep(1000)
        ' Clipboard access is marshalled back to the UI thread at SystemIdle priority, so it runs
        ' only after pending UI work.
        m_dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New Threading.ParameterizedThreadStart(AddressOf Me.DelayedCopyThread2), param)
    End Sub

    Private Sub DelayedCopyThread2(ByVal param As DelayedCopyParam)
        ' Only HTML content counts as a result of the copy; either way the saved clipboard is
        ' restored afterwards.
        If System.Windows.Clipboard.ContainsText(System.Windows.TextDataFormat.Html) Then
            m_myWindow.MagicCopy(param.source)
        End If
        param.clipboardState.Restore()
    End Sub

    ''' <summary>
    ''' Blocks the calling thread: after one second it checks every 100 ms until this window is the
    ''' foreground window again, and only then exports the page image.
    ''' </summary>
    Private Sub MakeScreenShot()
        Threading.Thread.Sleep(1000)
        Dim backToForegroundReached As Boolean = False

        Dim handle As IntPtr = (New System.Windows.Interop.WindowInteropHelper(m_window)).Handle
        Dim curWindow As IntPtr = Win32.GetForegroundWindow()
        If handle = curWindow Then
            backToForegroundReached = True
        End If

        While Not backToForegroundReached
            Threading.Thread.Sleep(100)
            curWindow = Win32.GetForegroundWindow()
            If handle = curWindow Then
                backToForegroundReached = True
            End If
        End While


        m_export.Export(m_myWindow.GetWebView, New ExportPageAsImage(m_window, m_myWindow, m_myWindow.GetWebView(), m_export))
    End Sub

    Public Sub UseIsLoadingEvent(ByVal webView As EO.WebBrowser.WebView)
        If webView.IsLoading = True Then
        End If
    End Sub

    ''' <summary>
    ''' Receives page script calls: ShowContextMenu is acted on only while a menu request is
    ''' pending, and the mouse-enter and mouse-leave names are accepted without effect.
    ''' </summary>
    Public Sub WebView_JSExtInvoke(ByVal sender As Object, ByVal e As EO.WebBrowser.JSExtInvokeArgs)
        If e.FunctionName = "onmouseenter" Then
        ElseIf e.FunctionName = "onmouseleave" Then
        ElseIf e.FunctionName = "ShowContextMenu" AndAlso m_menuPending Then
            m_menuPending = False
            ' Argument 0 is canUsePaste's result and argument 1 is the image address found by the
            ' script.
            m_needPasteMenuItem = CBool(e.Arguments(0))
            ' The address is used only when the click was over an image, so stale image items from
            ' an earlier menu cannot reappear.
            m_imageURL = If(m_isOverImage, CStr(e.Arguments(1)), "")
            CreateContextMenuFromJSCall()
        End If
    End Sub
End Class
