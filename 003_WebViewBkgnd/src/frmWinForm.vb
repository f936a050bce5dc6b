Imports System.Runtime.InteropServices
Imports EO.WebBrowser
Imports System.Data.DataRowExtensions

Partial Public Class frmWinForm

#Region "Api declarations"

    'Posición de la ventana
    <DllImport("user32.dll")> _
    Public Shared Function MoveWindow(ByVal hWnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
    End Function
#End Region

#Region "Global variables & objects"
    'Control de creación de instancias del formulario
    Private Shared FormList As New List(Of frmWinForm)
    Private Shared FormCount As Integer

    'WebView
    Private m_WebView As WebView = New WebView

    'Observable Collection to hold console messages
    Private m_Messages As New System.Collections.ObjectModel.ObservableCollection(Of String)()

    'objeto de conexión a la base de datos
    Public adapt As New galnenexDataSetTableAdapters.VisitedSitesTableAdapter
    Public IgnoreAdapter As New galnenexDataSetTableAdapters.IgnoreTableAdapter
    Public IgnoreDataTable As New galnenexDataSet.IgnoreDataTable
    Public UserIgnoreAdapter As New galnenexDataSetTableAdapters.IgnoreTableAdapter
    Public UserIgnoreDataTable As New galnenexDataSet.IgnoreDataTable
    'Sitios visitados
    Public tb As New galnenexDataSet.VisitedSitesDataTable

    'Interruptores
    Private boMustUpdate As Boolean = False
    Private g_bo_InPrivate As Boolean = False

#End Region

#Region "Form definition"
    ''' <summary>
    ''' The shared counters are not touched here; a form that is built but never shown is not
    ''' counted.
    ''' </summary>
    Public Sub New()
        'Al ser "Shared", FormCount y FormList se inicializan sólo una vez.
        'Llevan además la cuenta de las SIGUIENTES instancias que se van creando.

        InitializeComponent()
    End Sub
#End Region

#Region "Form creation call"
    ''' <summary>
    ''' Rutina llamada para crear el formulario.
    ''' </summary>
    ''' <param name="LeftPos">Posición izda en píxeles.</param>
    ''' <param name="TopPos">Posición superior en píxeles.</param>
    ''' <param name="WidthForm">Ancho en píxeles.</param>
    ''' <param name="HeightForm">Alto en píxeles.</param>
    ''' <param name="URL">Dirección a visitar.</param>
    ''' <param name="TopMost">Siempre encima.</param>
    ''' <param name="OnlyOneForm">Sólo una ventana.</param>
    ''' <param name="Owner1">El dueño de la ventana (un handle).</param>
    ''' <returns>Si se crea correctamente devuelve la instancia del formulario.</returns>
    Public Shared Function FormService(ByVal LeftPos As Integer, ByVal TopPos As Integer, _
                                      ByVal WidthForm As Integer, ByVal HeightForm As Integer, _
                                      ByVal URL As String, ByVal TopMost As Boolean, _
                                      ByVal OnlyOneForm As Boolean, ByVal Owner1 As IntPtr) As Object
        'Creador rutinario de formularios con parámetros opcionales para 'automatizar' la apertura y cierre de ventanas
        If OnlyOneForm = True Then
            ' The first open form is reused, so position, size, TopMost and Owner1 are ignored
            ' here; only the address changes.
            If FormCount > 0 Then
                Dim frmWbS As frmWinForm = FormList(0)
                frmWbS.m_txtURL.Text = URL ' actualizamos la dirección antes de mostrarla
                frmWbS.m_WebView.Url = URL ' actualizamos la dirección antes de mostrarla
                frmWbS.PictureBox1.Focus()
                frmWbS.Show()
                Return frmWbS
            Else
                Dim frmWb As New frmWinForm
                frmWb.Width = WidthForm 'Ajusta la anchura al valor solicitado
                frmWb.Height = HeightForm  'Ajusta la altura al valor solicitado
                frmWb.Location = New Point(LeftPos, TopPos) 'ajusta la posición al valor solicitado
                frmWb.m_txtURL.Text = URL
                frmWb.m_WebView.Url = URL
                frmWb.chkTopMost.Checked = TopMost
                ' Wraps the host's raw handle as an IWin32Window so it can be passed to Show as
                ' the owner.
                Dim win1 As New NativeWindow
                win1.AssignHandle(Owner1)
                frmWb.PictureBox1.Focus()
                'Makes the form "owned" instead "parented". This allow it to be moved to a different screen
                frmWb.Show(win1)
                win1.ReleaseHandle()
                ' Location set before Show is not kept unless StartPosition is Manual, so the
                ' requested bounds are applied again through the handle once the window exists.
                MoveWindow(frmWb.Handle, LeftPos, TopPos, WidthForm, HeightForm, True)
                Return frmWb
            End If
        Else
            ' Shown without an owner and without the MoveWindow step used above.
            Dim frmWbS As New frmWinForm
            frmWbS.Width = WidthForm 'Ajusta la anchura al valor solicitado
            frmWbS.Height = HeightForm  'Ajusta la altura al valor solicitado
            frmWbS.Location = New Point(LeftPos, TopPos) 'ajusta la posición al valor solicitado
            frmWbS.m_txtURL.Text = URL
            frmWbS.m_WebView.Url = URL
            frmWbS.chkTopMost.Checked = TopMost
            frmWbS.Show()
            Return frmWbS
        End If


    End Function
#End Region

#Region "New Window Event Handler"
    Private Sub NewWindowEventHandler(ByVal sender As Object, ByVal e As EO.WebBrowser.NewWindowEventArgs)
        ' The host decides what to do with the new-window request; nothing is opened here.
        RaiseEvent NewWindowToParent(e)
    End Sub
#End Region

#Region "LoadFailedHandler"
    Private Sub LoadFailedHandler(ByVal sender As Object, ByVal e As LoadFailedEventArgs)
    End Sub
#End Region

#Region "Form Load"
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Counted in Load, i.e. on first Show, and undone in FormClosed, so FormList(0) is always
        ' the oldest open form and FormCount matches FormList.Count.
        FormCount += 1
        FormList.Add(Me)

        'Create the WebView
        m_WebView.Create(PictureBox1.Handle)

        'WebView events
        AddHandler m_WebView.FaviconChanged, AddressOf m_WebView_FaviconChanged
        AddHandler m_WebView.ConsoleMessage, AddressOf m_WebView_ConsoleMessage
        AddHandler m_WebView.TitleChanged, AddressOf m_WebView_TitleChanged
        'Certificate errors
        AddHandler m_WebView.CertificateError, AddressOf m_WebView_CertificateErrorHandler

        'Capture webview window messages
        AddHandler m_WebView.KeyDown, AddressOf Me.KeyMsgEventHandler
        AddHandler m_WebView.MouseEnter, AddressOf Me.MouseEnterHandler

        'Load failures
        AddHandler m_WebView.LoadFailed, AddressOf Me.LoadFailedHandler

        ' Handle new windows events
        AddHandler m_WebView.NewWindow, AddressOf NewWindowEventHandler
        AddHandler m_WebView.UrlChanged, Sub(s As Object, ev As EventArgs) m_txtURL.Text = m_WebView.Url

        'Database load
        Try
            ' If a Fill throws, the fills after it are skipped and the tables stay empty, so
            ' BeforeNavigate then blocks nothing and still records every visit.
            FillDatabase()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        'Handle BeforeNavigate to determine when to blacklist pages
        AddHandler m_WebView.BeforeNavigate, AddressOf m_WebView_BeforeNavigate

        'Load a hello string when a user data is empty
        If m_WebView.Url = Nothing OrElse m_WebView.Url.Trim = "" Then
            m_WebView.LoadHtml(My.Resources.HelloString)
        End If

    End Sub
#End Region

#Region "Database"
    Public Sub FillDatabase()
        adapt.Fill(tb)
        IgnoreAdapter.Fill(IgnoreDataTable)
        UserIgnoreAdapter.Fill(UserIgnoreDataTable)
    End Sub

    ''' <summary>
    ''' Records a visit in VisitedSites: an address already in the log counts once more, a new one is
    ''' added; either way with the date of this visit.
    ''' </summary>
    Private Sub SaveVisitedAddress(ByVal sUrl As String, ByVal sDescription As String)
        Dim row As galnenexDataSet.VisitedSitesRow = tb.FirstOrDefault(Function(r) Not r.IsAddressNull AndAlso r.Address = sUrl)
        If row Is Nothing Then
            row = tb.NewVisitedSitesRow()
            row.Address = sUrl
            row.Qty = 0
            row.Description = sDescription
            row.Domain = CleanAddress(sUrl).Split("/"c)(0)
            row.Zoom = 100
            tb.AddVisitedSitesRow(row)
        End If
        row.Qty += 1
        row.Date__ = Now
        adapt.Update(tb)
    End Sub
#End Region

#Region "Events (extended)"
    Public Event ActivateChanged(ByVal Activated As Boolean)
    Public m_fActivate As Boolean = True

    Public Event SyncChanged(ByVal sync As Boolean)

    Public Event NewWindowToParent(ByVal e As EO.WebBrowser.NewWindowEventArgs)

    Public Event ExtClose()
#End Region

#Region "Local class functions"

#Region "Clean web address"
    Private Function CleanAddress(ByVal sAddress As String) As String
        If sAddress = "" Then
            CleanAddress = ""
            Exit Function
        End If

        'Trim, remove http://, remove www. , make lowercase...
        sAddress = Trim(sAddress)
        sAddress = Replace(sAddress, "http://", "")
        sAddress = Replace(sAddress, "https://", "")
        sAddress = Replace(sAddress, "www.", "")
        sAddress = Replace(sAddress, "ftp://", "")

        ' Removes one trailing slash only, and never from a lone "/": "a.com//" becomes "a.com/".
        If Strings.Right(sAddress, 1) = "/" And Len(sAddress) > 1 Then
            sAddress = Strings.Left(sAddress, Len(sAddress) - 1)
        End If
        ' Doubles single quotes so the result can sit inside a quoted SQL string.
        sAddress = Replace(sAddress, "'", "''")
        CleanAddress = sAddress
    End Function
#End Region

#End Region

#Region "Private methods"

    'Start new URL
#Region "StartNewURL"
    Private Sub StartNewURL()
        Try
            ' Invoke runs the update on the UI thread. It throws once the handle is gone, which
            ' the Catch absorbs.
            Me.Invoke(Sub()
                          m_txtURL.BackColor = Color.White
                          btnBack.Enabled = m_WebView.CanGoBack
                          btnForward.Enabled = m_WebView.CanGoForward
                      End Sub)
        Catch ex As Exception
            'errors manangement non necessario (o faccio una errorHandling oppure non faccio proprio niente)
        End Try
    End Sub
#End Region

#End Region

#Region "WebView - ConsoleMessage"
    Private Sub m_WebView_ConsoleMessage(ByVal sender As Object, ByVal e As ConsoleMessageEventArgs)
        Dim strMessage As String
        strMessage = String.Format("{0} line# {1}:{2}", e.Source, e.LineNumber, e.Message)
        m_Messages.Add(strMessage)
    End Sub
#End Region

#Region "Certificate errors"
    Private Sub m_WebView_CertificateErrorHandler(ByVal sender As Object, ByVal e As CertificateErrorEventArgs)
        'Invalid certificates are not accepted: the request is not continued.
    End Sub
#End Region

#Region "WebView - FaviconChanged"
    Private Sub m_WebView_FaviconChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
#End Region

#Region "WebView - TitleChanged"
    Private Sub m_WebView_TitleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Text = m_WebView.Title
    End Sub
#End Region

#Region "Back click"
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        StartNewURL()
        Dim task As NavigationTask = m_WebView.GoBack()
        m_txtURL.Text = m_WebView.Url
    End Sub
#End Region

#Region "Forward click"
    Private Sub btnForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnForward.Click
        StartNewURL()
        Dim task As NavigationTask = m_WebView.GoForward()
        m_txtURL.Text = m_WebView.Url
    End Sub
#End Region

#Region "Refresh click"
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        StartNewURL()

        ' Setting Url starts the navigation; Enter in the address box comes through here too.
        m_WebView.Url = m_txtURL.Text
    End Sub
#End Region

#Region "Form resize"
    Private Sub Form_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Example: Height 290, PictureBox Y 43 and checkbox height 17 leave 290 - 43 - 60 - 17 =
        ' 170 for the page, with the checkboxes at 43 + 170 + 20 = 233.
        PictureBox1.Width = Me.Width - SystemInformation.VerticalScrollBarWidth - 13
        PictureBox1.Height = Me.Height - PictureBox1.Location.Y - 60 - chkTopMost.Height
        chkTopMost.Location = New Point(chkTopMost.Location.X, PictureBox1.Location.Y + PictureBox1.Height + 20)
        chkSyncResize.Location = New Point(chkSyncResize.Location.X, PictureBox1.Location.Y + PictureBox1.Height + 20)

        If chkSyncResize.Checked Then
        End If
    End Sub
#End Region

#Region "Form closed"
    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        'If we close the main call form, close the attached child
        RaiseEvent ExtClose()

        ' Closing the reused form lets the next OnlyOneForm call take the next form in the list or
        ' create a new one.
        FormCount -= 1 'Actualizamos el número de formularios cargados
        FormList.Remove(Me) 'Lo quitamos de la lista
    End Sub
#End Region

#Region "TopMost changed"
    Private Sub chkTopMost_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTopMost.CheckedChanged
        If chkTopMost.Checked Then
            Me.TopMost = True
        Else
            Me.TopMost = False
        End If
    End Sub
#End Region

#Region "URL writing"
    Private Sub m_txtURL_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles m_txtURL.KeyPress
        'If Enter key is detected start sequence to download the typed URL
        If e.KeyChar = Convert.ToChar(Keys.Enter) Then
            ' The arguments are not used by the handler, so Nothing is passed.
            btnRefresh_Click(Nothing, Nothing)
        End If
    End Sub
#End Region

#Region "Key detect down"
    Private Sub frmWinForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' m_fActivate starts True; each Escape flips it and ActivateChanged carries the new
            ' value.
            If m_fActivate Then
                Me.Text = "HyperTouch is deactivated (press Esc to change)"
                m_fActivate = False
            Else
                Me.Text = "HyperTouch is ACTIVATED! Use the ESC key to switch HyperTouch ON/OFF"
                m_fActivate = True
            End If
            RaiseEvent ActivateChanged(m_fActivate)
        End If
    End Sub
#End Region

#Region "Retrieve high level keydown event"
    Private Sub KeyMsgEventHandler(ByVal sender As Object, ByVal e As WndMsgEventArgs)
        ' &H100S is WM_KEYDOWN as a Short literal; WParam 27 is the Escape virtual key.
        If (e.Message = &H100S) Then
            'e.Message=WM_KEYDOWN = 0x100,
            If e.WParam = 27 Then ' e.WParam = Keys: 27 = ESC, intercettata anche nell'altra routine... precedenza?
                ' Same toggle as frmWinForm_KeyDown, for keys that go to the browser window rather
                ' than to the form.
                If m_fActivate Then
                    Me.Text = "HyperTouch is deactivated (press Esc to change)"
                    m_fActivate = False
                Else
                    Me.Text = "HyperTouch is ACTIVATED! Use the ESC key to switch HyperTouch ON/OFF"
                    m_fActivate = True
                End If
                RaiseEvent ActivateChanged(m_fActivate)
            End If

        End If
    End Sub
#End Region

#Region "Detect mouse movement"
    Private Sub MouseEnterHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        m_WebView.SetFocus()
    End Sub
#End Region

#Region "Synchronize resize between caller and called forms"
    Private Sub chkSyncResize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSyncResize.CheckedChanged

        RaiseEvent SyncChanged(chkSyncResize.Checked)
    End Sub
#End Region


    Private Sub m_WebView_BeforeNavigate(sender As Object, e As BeforeNavigateEventArgs)
        Dim sUrl = e.NewUrl
        Try


            Dim result = From row In IgnoreDataTable _
                         Where e.NewUrl.Contains(row.Name) _
                         Select row

            ' The system list is checked before the user list; a match in either stops the page,
            ' and blocked pages are never recorded.
            If result.Count() <> 0 Then
                e.Cancel = True
                m_WebView.StopLoad() 'Neutralize website loading
                Exit Sub
            End If

            Dim result1 = From row In UserIgnoreDataTable _
             Where e.NewUrl.Contains(row.Name) _
             Select row

            If result1.Count() <> 0 Then
                e.Cancel = True
                m_WebView.StopLoad() 'Neutralize website loading
                Exit Sub
            End If


            ' Only pages that pass both lists reach this point, with the full address as received.
            SaveVisitedAddress(e.NewUrl, "")
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try


    End Sub


End Class
