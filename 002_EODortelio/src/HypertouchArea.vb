' Builds a WPF panel that hosts an EO.WebBrowser view for the HyperTouch feature. The panel is a
' grid: its first two rows are fixed at 25 pixels and hold a title with a close button and a
' read-only URL box with a favorites button, and its third row holds the browser. The constructor
' creates the browser before the ExportManager, UI and SampleHandler helpers that take it, wires
' the view's events, then loads the embedded hypertouch page. Navigation goes through the URL
' property, which throttles repeats and is blocked while a certificate error is handled. Most
' IMyWindow members forward to the owning MainWindow, and AttachView2 puts the grid into a
' SplitView.
Option Explicit On

Imports EO.Wpf
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Imports EO.WebBrowser

Public Class HypertouchArea
    Implements IMyWindow
    ''' <summary>
    ''' Title texts shown by SetTitle; the Esc key in the browser swaps between these two.
    ''' </summary>
    Private Const titleActivated = "HyperTouch is ACTIVATED! Use the ESC key to switch HyperTouch ON/OFF"
    Private Const titleDeactivated = "HyperTouch is deactivated (press Esc to change)"

    Public Delegate Sub ActivateChangedEventHandler(ByVal Activated As Boolean)
    Public Event ActivateChanged As ActivateChangedEventHandler

    Public Delegate Sub QuoteReferencesEventEventHandler(ByVal ui As UI, ByVal webView As EO.WebBrowser.WebView)
    Public Event QuoteReferencesEvent As QuoteReferencesEventEventHandler

    Public Delegate Sub NewPageEventHandler(url As String)
    Public Event NewPage As NewPageEventHandler

    Public Delegate Sub ShowReferencesEventHandler(word As String)
    Public Event ShowReferences As ShowReferencesEventHandler

    Public Delegate Sub SyncChangedEventHandler(ByVal sync As Boolean)
    Public Event SyncChanged As SyncChangedEventHandler

    Public m_mainWindow As MainWindow

    Private m_Messages As New ObservableCollection(Of String)
    Private m_export As ExportManager
    Private m_ui As UI
    ''' <summary>
    ''' Last right-button press position inside the browser, recorded by WebView_MouseDown and
    ''' handed to the context menu call.
    ''' </summary>
    Private m_mousePoint As System.Drawing.Point = New System.Drawing.Point(0, 0)
    Private m_grid As Grid
    Private m_label As Label
    Private m_gridLabel As Grid
    Private m_gridURL As Grid

    Private m_txtUrl As TextBox
    Private m_btnAddFavorite As BitmapButton
    Private m_btnClose As BitmapButton
    ''' <summary>
    ''' Cleared only while a certificate error is being handled; during that time the URL setter
    ''' ignores new addresses.
    ''' </summary>
    Private m_canChangeUrl As Boolean = True

    Private m_fActivate As Boolean = True
    Private m_webControl As WebControlEx = Nothing
    Public m_sLastAddress As String
    ''' <summary>
    ''' Time of the last accepted URL change; starting far in the past means the first assignment is
    ''' never throttled by the two-second check.
    ''' </summary>
    Dim m_dtmLastTime As DateTime = New DateTime(1980, 1, 1)
    Public m_ratio As Double = 0
    Private m_sampleHandler As SampleHandler

    Public Property ActiveMode() As Boolean
        Get
            Return m_fActivate
        End Get
        Set(value As Boolean)
            m_fActivate = value
            If (m_fActivate) Then
                SetTitle(titleActivated)
            Else
                SetTitle(titleDeactivated)
            End If
        End Set
    End Property

    Public Property URL() As String
        Get
            Return m_sLastAddress
        End Get
        Set(value As String)
            ' Setting the same address again within two seconds is ignored: "a" at time 0 loads,
            ' "a" at 1.5 s returns here, and "a" at 3 s loads again; a different address always
            ' passes this check.
            If value = m_sLastAddress Then
                If (Date.Now - m_dtmLastTime).TotalSeconds < 2 Then
                    Return
                End If
            End If
            ' When blocked by certificate handling the value is dropped, not deferred; otherwise
            ' the time, the stored address, the text box and the page load are updated together.
            If m_canChangeUrl Then
                m_dtmLastTime = Date.Now
                m_sLastAddress = value
                m_txtUrl.Text = value
                m_webControl.WebView.LoadUrl(value)
            End If
        End Set
    End Property

    Public Sub New(mainWindow As MainWindow)
        Me.m_mainWindow = mainWindow
        ' Create a grid with three rows
        m_grid = New Grid
        ' Rows 0 and 1 get a fixed 25-pixel height; row 2 keeps its default size and takes the
        ' remaining space for the browser.
        Dim r As New RowDefinition
        m_grid.RowDefinitions.Add(r)
        r.Height = New System.Windows.GridLength(25)
        AddFirstRowElements()

        Dim r2 As New RowDefinition
        r2.Height = New System.Windows.GridLength(25)
        m_grid.RowDefinitions.Add(r2)
        AddSecondRowElements()

        Dim r1 As New RowDefinition
        m_grid.RowDefinitions.Add(r1)
        ' The browser occupies the third row
        m_webControl = New WebControlEx
        ' Placed in row 2, with only the left margin changed to 5 so it lines up with the label
        ' and URL box above.
        m_webControl.SetValue(Grid.RowProperty, 2)
        m_webControl.Margin = New Thickness(5, m_webControl.Margin.Top, m_webControl.Margin.Right, m_webControl.Margin.Bottom)
        m_grid.Children.Add(m_webControl)

        ' The helpers are built only after the browser control exists because each receives it or
        ' its WebView.
        Me.m_export = New ExportManager(Me.m_mainWindow, m_webControl)
        Me.m_ui = New UI(m_export, m_mainWindow, Me, m_webControl.WebView, m_mainWindow.Dispatcher)
        Me.m_sampleHandler = New SampleHandler(Me)

        ' Registered before the first LoadHtml, so the handler is in place for the requests the
        ' start page makes.
        m_webControl.WebView.RegisterResourceHandler(Me.m_sampleHandler)
        Me.AttachEvents()
        m_webControl.WebView.LoadHtml(My.Resources.hypertouch)
    End Sub

    Private Sub AddFirstRowElements()
        ' create the grid
        m_gridLabel = New Grid()
        ' The inner grid splits row 0 into a column that takes the rest of the width for the title
        ' and a 20-pixel column for the close button.
        m_gridLabel.ColumnDefinitions.Add(New ColumnDefinition)
        Dim CDBtn As New ColumnDefinition()
        CDBtn.Width = New System.Windows.GridLength(20)
        m_gridLabel.ColumnDefinitions.Add(CDBtn)
        m_gridLabel.SetValue(Grid.RowProperty, 0)
        m_grid.Children.Add(m_gridLabel)

        ' Now populate the grid with elements
        ' Add the title label
        m_label = New Label()
        m_label.FontStyle = Windows.FontStyles.Italic
        m_label.Foreground = Windows.Media.Brushes.Blue
        ' Reduce its left padding
        m_label.Margin = New Thickness(5, m_label.Margin.Top, m_label.Margin.Right, m_label.Margin.Bottom)
        ' The label must be created before this call because SetTitle writes its Content.
        Me.SetTitle(titleActivated)
        m_label.SetValue(Grid.RowProperty, 0)
        m_gridLabel.Children.Add(m_label)
        Me.AddBtnClose()
    End Sub

    Private Sub AddSecondRowElements()
        ' Add another label to display the url
        m_txtUrl = New TextBox()
        m_txtUrl.IsReadOnly = True
        m_txtUrl.SetValue(Grid.RowProperty, 1)
        m_txtUrl.Margin = New Thickness(5, m_txtUrl.Margin.Top, m_txtUrl.Margin.Right, m_txtUrl.Margin.Bottom)
        m_txtUrl.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
        m_grid.Children.Add(m_txtUrl)
        Me.AddBtnAddFavorite()
    End Sub

    Private Sub AddBtnAddFavorite()
        m_btnAddFavorite = New BitmapButton
        m_btnAddFavorite.Width = 20

        m_btnAddFavorite.Source = ImageTools.GetResourceImageFromImages("Star.png")
        m_btnAddFavorite.ToolTip = "Add to favorites"
        m_btnAddFavorite.SetValue(Grid.RowProperty, 1)

        m_btnAddFavorite.HorizontalAlignment = System.Windows.HorizontalAlignment.Right

        ' The style gives the button a light gray background only while the mouse is over it.
        Dim st As New Style(GetType(BitmapButton))
        Dim s As New Setter()
        s.Property = Control.BackgroundProperty
        s.Value = Brushes.LightGray

        Dim mouseOverTrigger As New Trigger()
        mouseOverTrigger.Property = UIElement.IsMouseOverProperty
        mouseOverTrigger.Value = True

        mouseOverTrigger.Setters.Add(s)

        st.Triggers.Add(mouseOverTrigger)

        Me.m_btnAddFavorite.Style = st
        AddHandler m_btnAddFavorite.Click, AddressOf btnAddFavorite_Click
        m_grid.Children.Add(m_btnAddFavorite)

    End Sub

    Private Sub AddBtnClose()
        m_btnClose = New BitmapButton
        m_btnClose.Width = 23
        m_btnClose.Height = 23
        m_btnClose.Source = ImageTools.GetResourceImageFromImages("WinCloseButton.png")

        m_btnClose.ToolTip = "Close Hypertouch"
        m_btnClose.SetValue(Grid.ColumnProperty, 1)
        Dim st As New Style(GetType(BitmapButton))
        Dim s As New Setter()
        s.Property = Control.BackgroundProperty
        s.Value = Brushes.LightGray

        Dim mouseOverTrigger As New Trigger()
        mouseOverTrigger.Property = UIElement.IsMouseOverProperty
        mouseOverTrigger.Value = True

        mouseOverTrigger.Setters.Add(s)
        st.Triggers.Add(mouseOverTrigger)
        Me.m_btnClose.Style = st

        AddHandler m_btnClose.Click, AddressOf btnClose_Click
        m_gridLabel.Children.Add(m_btnClose)

    End Sub

    Private Sub WebView_BeforeContextMenu(sender As Object, e As EO.WebBrowser.BeforeContextMenuEventArgs)
        ' Only images count as media here; the point stored by WebView_MouseDown is passed along
        ' with the menu request.
        Dim fOverMedia = e.MenuInfo.MediaType = ContextMenuMediaType.Image
        m_ui.ShowContextMenuWithoutReferences(sender, e, m_mousePoint, fOverMedia)
    End Sub

    Private Sub WebView_BeforeRequestLoad(sender As Object, e As EO.WebBrowser.BeforeRequestLoadEventArgs)
        ' Parental control runs first. A blocked page is cancelled, counted, reported to the user,
        ' and the method returns, so neither ad suppression nor WebViewTool sees the request.
        If g_bo_ParentalControlEnabled Then
            If ParentalControl_byURL(e.Request.Url) Then
                e.Canceled = True
                g_l_Ads_Blocked += 1
                MessageBox.Show(m_mainWindow, "Web page is not displayed in accordance to Parental Control settings", "Content validation", MessageBoxButton.OK, MessageBoxImage.Warning)
                Return
            End If
        End If

        If g_boSuppressAds Then
            ' Ad checks only run on requests not already cancelled;
            ' WebViewTool.BeforeRequestLoadHandler is still called for requests cancelled here.
            If Not e.Canceled Then
                If SuppressAd(e.Request.Url) Then
                    e.Canceled = True
                End If
            End If
        End If
        WebViewTool.BeforeRequestLoadHandler(m_mainWindow, sender, e)
    End Sub
    Private Sub WebView_CertificateErrorHandler(sender As Object, e As EO.WebBrowser.CertificateErrorEventArgs)
        ' Blocking URL changes while the tool handles the error means any URL property assignment
        ' made meanwhile is discarded; the flag is restored afterwards.
        m_canChangeUrl = False
        WebViewTool.CertificateErrorHandler(m_mainWindow, sender, e)
        m_canChangeUrl = True
    End Sub
    Public Sub m_WebView_DOMIsReady(ByVal webView As EO.WebBrowser.WebView)
        ' Empty and about:blank addresses are skipped, as is private mode, so only real pages
        ' reach the visual history.
        If webView.Url = "" Then
            Return
        End If
        If webView.Url = "about:blank" Then
            Return
        End If
        If (m_mainWindow.IsPrivateMode = True) Then Return
        Dim historySaver As New VisualHistorySaver(webView, m_webControl.Domain)
        historySaver.Save(m_mainWindow.Dispatcher)
    End Sub
    Private Sub WebView_ConsoleMessage(sender As Object, e As EO.WebBrowser.ConsoleMessageEventArgs)
        Dim message As String = String.Format("{0} line# {1}:{2}", e.Source, e.LineNumber, e.Message)
        m_Messages.Add(message)
    End Sub
    Private Sub WebView_FaviconChanged(sender As Object, e As EventArgs)
    End Sub
    Private Sub WebView_LoadFailed(sender As Object, e As LoadFailedEventArgs)
        WebViewTool.LoadFailed(sender, e, m_mainWindow.IsPrivateMode, True)
    End Sub
    Private Sub WebView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        ' Only right-button presses are recorded because the point is used only for the context
        ' menu.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            m_mousePoint = e.Location
        End If
    End Sub
    Private Sub WebView_UrlChanged(sender As Object, e As EventArgs)
        ' Refreshes the box from the WebView's own Url, so links and redirects show the page now
        ' loaded.
        m_txtUrl.Text = m_webControl.WebView.Url
    End Sub
    Private Sub WebView_KeyDown(sender As Object, e As EO.WebBrowser.WndMsgEventArgs)
        ' 256 is the Windows WM_KEYDOWN message and 27 the Escape virtual-key code, so each Esc
        ' press flips ActiveMode and, with it, the title.
        If e.Message = 256 Then
            If e.WParam = New IntPtr(27) Then
                ActiveMode = Not ActiveMode
            End If
        End If
    End Sub
    Private Sub btnAddFavorite_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        clsFavorite.AddSiteToFavorites(m_webControl, FavoriteWindow.Instance(m_mainWindow, m_mainWindow))
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The main window's visibility flag is toggled before it is asked to hide the panel.
        m_mainWindow.m_boHyperTouchIsVisible = Not m_mainWindow.m_boHyperTouchIsVisible
        m_mainWindow.HideHypertouchWindow()
    End Sub

    Private Sub AttachEvents()
        ' Must run after m_webControl is created. All handlers go on its WebView except
        ' DOMIsReady, which is an event of the WebControlEx itself.
        AddHandler m_webControl.WebView.BeforeContextMenu, AddressOf WebView_BeforeContextMenu
        AddHandler m_webControl.WebView.BeforeRequestLoad, AddressOf WebView_BeforeRequestLoad
        AddHandler m_webControl.WebView.CertificateError, AddressOf WebView_CertificateErrorHandler
        AddHandler m_webControl.WebView.FaviconChanged, AddressOf Me.WebView_FaviconChanged
        AddHandler m_webControl.WebView.UrlChanged, AddressOf Me.WebView_UrlChanged
        AddHandler m_webControl.WebView.ConsoleMessage, AddressOf WebView_ConsoleMessage
        AddHandler m_webControl.WebView.KeyDown, AddressOf WebView_KeyDown
        AddHandler m_webControl.WebView.MouseDown, AddressOf WebView_MouseDown
        AddHandler m_webControl.WebView.MouseEnter, AddressOf MouseEnterHandler
        AddHandler m_webControl.WebView.LoadFailed, AddressOf WebView_LoadFailed
        AddHandler m_webControl.WebView.NewWindow, AddressOf NewWindowEventHandler
        AddHandler m_webControl.DOMIsReady, AddressOf Me.m_WebView_DOMIsReady
    End Sub
    Public Sub AttachView2(splitView As SplitView)
        ' The whole three-row grid, not just the browser, becomes the split view's second pane.
        splitView.View2 = m_grid
    End Sub
    Sub CommonQuoteCopy(ByVal webView As EO.WebBrowser.WebView) Implements IMyWindow.CommonQuoteCopy
        RaiseEvent QuoteReferencesEvent(Me.m_ui, webView)
    End Sub
    Function GetWebControl() As WebControlEx Implements IMyWindow.GetWebControl
        Return Me.m_webControl
    End Function
    Public Function GetWebView() As EO.WebBrowser.WebView Implements IMyWindow.GetWebView
        Return m_webControl.WebView
    End Function
    Function IsUseImages() As Boolean Implements IMyWindow.IsUseImages
        Return MainWindow.m_useImages
    End Function
    Public Sub MagicCopy(ByVal source As String) Implements IMyWindow.MagicCopy
        Me.m_mainWindow.MagicCopy(source)
    End Sub
    Private Sub MouseEnterHandler(sender As Object, e As EventArgs)
        ' Giving the browser focus when the pointer enters lets key presses such as Esc reach
        ' WebView_KeyDown without a prior click.
        m_webControl.WebView.SetFocus()
    End Sub
    Private Sub NewWindowEventHandler(sender As Object, e As NewWindowEventArgs)
        ' New-window requests are reported through NewPage with the target URL, leaving
        ' subscribers to open the page.
        RaiseEvent NewPage(e.TargetUrl)
    End Sub
    Public Sub OpenImageInNewTab(ByVal imageURL As String) Implements IMyWindow.OpenImageInNewTab
        m_mainWindow.OpenImageInNewTab(imageURL)
    End Sub

    Private Sub SetTitle(ByVal text As String)
        m_label.Content = text
    End Sub

    Public Function IsMagicCopyEnabled() As Boolean Implements IMyWindow.IsMagicCopyEnabled
        Return m_mainWindow.IsMagicCopyEnabled()
    End Function
    Public Sub ResumeMagicCopyTimer() Implements IMyWindow.ResumeMagicCopyTimer
        m_mainWindow.ResumeMagicCopyTimer()
    End Sub
    Public Sub TemporarilyStopMagicCopyTimer() Implements IMyWindow.TemporarilyStopMagicCopyTimer
        m_mainWindow.TemporarilyStopMagicCopyTimer()
    End Sub

End Class
