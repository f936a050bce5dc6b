' Shows a modal message window whose text, title, icon, button set and optional auto-close delay
' come from public fields, so callers must set those fields before calling ShowMessage.
' Window_Loaded copies the fields into the controls, builds the buttons for the chosen
' MessageBoxButton value and starts the timer when a delay is set. Each button handler records its
' result and closes the window. Closing stops the timer and sets the wait handle that ShowMessage
' waits on after ShowDialog returns, and ShowMessage then returns the recorded result.
Imports System.Threading
Imports System.Windows.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class CustomMessageBox

    ''' <summary>
    ''' Bundles a string and a dispatcher so both can travel as the single argument that
    ''' ThreadForWindow takes.
    ''' </summary>
    Public Class ThreadParam
        Public m_str As String = ""
        Public m_dispatcher As Dispatcher = Nothing
    End Class

    Private m_btn1Clicked As Boolean = False
    Private m_btn2Clicked As Boolean = False
    ''' <summary>
    ''' Manual-reset handle that stays signalled once set; ShowMessage resets it and Window_Closed
    ''' sets it.
    ''' </summary>
    Private m_event As EventWaitHandle = New EventWaitHandle(False, EventResetMode.ManualReset)
    ''' <summary>
    ''' Stays at its default, MessageBoxResult.None, when the window closes without a button click,
    ''' such as by the timer or the title bar.
    ''' </summary>
    Dim m_result As MessageBoxResult
    Public m_title As Object = ""
    Public m_message As String = ""
    Public m_buttons As MessageBoxButton = MessageBoxButton.OK
    Public m_defButtons As MessageBoxResult = MessageBoxResult.OK
    Public m_imageSource As ImageSource = ImageTools.GetResourceBitmapImage("App.ico")
    ''' <summary>
    ''' Auto-close delay in milliseconds: zero or less keeps the window open until the user closes
    ''' it, while 5000 closes it about five seconds after loading.
    ''' </summary>
    Public m_timeInterval As Integer = 0
    Dim m_timer As Timers.Timer = New Timers.Timer

    Dim m_btnOK As Button
    Dim m_btnCancel As Button
    Dim m_btnYes As Button
    Dim m_btnNo As Button

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        m_timer.Stop()
        m_timer.Dispose()
        m_event.Set()
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        TextBlockMessage.Text = m_message
        imgMain.Source = m_imageSource
        Me.Title = m_title

        If m_buttons = MessageBoxButton.OK Then
            CreateOKButton()
        ElseIf m_buttons = MessageBoxButton.OKCancel Then
            CreateOKButton()
            CreateCancelButton()
        ElseIf m_buttons = MessageBoxButton.YesNo Then
            CreateYesButton()
            CreateNoButton()
        ElseIf m_buttons = MessageBoxButton.YesNoCancel Then
            CreateYesButton()
            CreateNoButton()
            CreateCancelButton()
        End If

        If m_timeInterval > 0 Then
            AddHandler m_timer.Elapsed, AddressOf TimerElapsed
            m_timer.Interval = m_timeInterval
            m_timer.Enabled = True
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Function CreateButton(ByVal text As String, ByVal handler As RoutedEventHandler) As Button
        Dim btn As New Button
        btn.Content = text
        btn.Margin = New Thickness(5, 5, 5, 5)
        btn.Width = 50
        AddHandler btn.Click, handler

        Return btn
    End Function

    Private Sub CreateOKButton()
        m_btnOK = CreateButton("OK", AddressOf btnOk_Click)
        panelButtons.Children.Add(m_btnOK)
    End Sub

    Private Sub CreateCancelButton()
        m_btnCancel = CreateButton("Cancel", AddressOf btnCancel_Click)
        panelButtons.Children.Add(m_btnCancel)
    End Sub

    Private Sub CreateYesButton()
        m_btnYes = CreateButton("Yes", AddressOf btnYes_Click)
        panelButtons.Children.Add(m_btnYes)
    End Sub

    Private Sub CreateNoButton()
        m_btnNo = CreateButton("No", AddressOf btnNo_Click)
        panelButtons.Children.Add(m_btnNo)
    End Sub

    ''' <summary>
    ''' Reset first, so the wait after ShowDialog returns only once this showing's Closed handler
    ''' has run.
    ''' </summary>
    Public Function ShowMessage() As MsgBoxResult

        m_event.Reset()

        ShowDialog()

        m_event.WaitOne()

        Return m_result
    End Function

    ''' <summary>
    ''' Queues ThreadForWindow2 on the given dispatcher at SystemIdle priority, passing param along,
    ''' so it runs after all higher-priority dispatcher work.
    ''' </summary>
    Private Shared Sub ThreadForWindow(ByVal param As ThreadParam)
        Dim dispatcher As Dispatcher = param.m_dispatcher
        dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New System.Threading.ParameterizedThreadStart(AddressOf ThreadForWindow2), param)
    End Sub

    Private Shared Sub ThreadForWindow2(ByVal param As ThreadParam)
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_result = MessageBoxResult.OK
        Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_result = MessageBoxResult.Cancel
        Close()
    End Sub

    Private Sub btnYes_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_result = MessageBoxResult.Yes
        Close()
    End Sub

    Private Sub btnNo_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        m_result = MessageBoxResult.No
        Close()
    End Sub

    ''' <summary>
    ''' Elapsed is raised on a thread-pool thread, which may not touch the window, so Close is
    ''' posted to the window's dispatcher instead.
    ''' </summary>
    Private Sub TimerElapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs)
        Dispatcher.BeginInvoke(New System.Action(AddressOf Close))
    End Sub
End Class
