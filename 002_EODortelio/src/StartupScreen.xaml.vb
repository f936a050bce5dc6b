' Shows a startup window of launch choices while the main application window is built on its own
' STA thread, then hands the chosen choice to that window. Once loaded, the startup window asks
' StartupLogic to create the main window, either at once or when the application raises its
' initialized event. StartupLogic builds that window hidden, records it, sets a ready flag and
' runs a dispatcher loop on the new thread. A click made before the flag is set is stored in one
' of the m_call* flags and replayed by a polling background thread. A click made after the flag is
' set runs its task at once. Each task posts a load method to the main window's dispatcher.
Option Strict Off
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Threading


Class StartupOption

    ''' <summary>
    ''' Filled by DisplayHomeGroupMessage as an output of LoadHomeGroup; nothing else in this class
    ''' reads it.
    ''' </summary>
    Dim hSearch As Collections.ObjectModel.Collection(Of String) = Nothing
    ''' <summary>
    ''' Signature shared by the Task* methods, so UserAction can run any of them or defer it.
    ''' </summary>
    Private Delegate Sub UserActionDeletage()

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' In invisible mode no home group text is loaded and no replay thread starts;
        ' Window_Loaded closes this window instead.
        If Not App.IsInvisibleMode Then
            DisplayHomeGroupMessage()

            '  This thread checks periodically if user action should be called
            Dim scheduleThread As New Thread(AddressOf ThreadUserActions)
            ' The thread ends after replaying one stored action, or on its next poll once
            ' m_continueActionsThread is False.
            scheduleThread.Start()
        End If
    End Sub

    Private Sub Window_Activated(sender As Object, e As System.EventArgs)
        ' Skipped until ContentRendered has run once, so the first tooltip setup happens after the
        ' content is drawn.
        If m_ContentWasRendered Then
            SwitchTooltipsVisibility()
        End If
    End Sub

    Private Sub Window_Closed(sender As System.Object, e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' With no main window yet, closing is cancelled so the window stays open until ThreadClose can
    ''' close the main window once it exists. In invisible mode the close goes ahead.
    ''' </summary>
    Private Sub Window_Closing(sender As System.Object, e As System.ComponentModel.CancelEventArgs)
        If App.Instance.m_startupLogic.m_mainWindows.Count() = 0 Then
            ' Do not close the last window, but just leave it invisible; dummy thread will close it after a moment
            If Not App.IsInvisibleMode Then
                Dim thread As New System.Threading.Thread(AddressOf ThreadClose)
                thread.Start()
                e.Cancel = True
            End If
        Else
            ' Close each main window
            App.Instance.m_startupLogic.CloseMainWindows()
        End If
        ' Stops the replay thread at its next 100 ms poll, unless it is already running a stored
        ' task.
        m_continueActionsThread = False
    End Sub

    Dim m_ContentWasRendered As Boolean
    ''' <summary>
    ''' Runs on each render, so tooltips are re-applied whenever the window is shown again.
    ''' </summary>
    Private Sub Window_ContentRendered(sender As Object, e As EventArgs)
        'When the visibility of the window has been changed and the content has been rendered (Solution for OnShow event), it is necessary to call the content of SwitchTooltipState sub procedure synchonized with the main UI thread. 
        SwitchTooltipsVisibility()
        m_ContentWasRendered = True
    End Sub

    Private Sub Window_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Close() does not return early here, so the main window is still created below.
        If App.IsInvisibleMode Then
            Close()
        End If
        If App.Instance.Initialized Then
            App.Instance.m_startupLogic.CreateMainWindow()
        Else
            ' Defers creation until the application finishes initializing; the handler is not
            ' removed afterwards.
            AddHandler App.Instance.InitializedEvent, AddressOf App.Instance.m_startupLogic.CreateMainWindow
        End If
    End Sub

    ' --------------------------------------------------------------------------
    '  Event procedures for buttons
    ' --------------------------------------------------------------------------

    Private Sub btnAdvertisement_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskLoadAdvertiseBusiness, m_callAdvertisement)
    End Sub

    Private Sub btnBlank_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskBlank, m_callBlank)
    End Sub

    Private Sub btnHomeGroup_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskLoadHomeGroup, m_callHomeGroup)
    End Sub

    Private Sub btnLastVisited_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskLastSaved, m_callLastVisited)
    End Sub

    Private Sub btnPresets_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskLoadPresetsPage, m_callPresetsPage)
    End Sub

    Private Sub btnVisualHistory_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskLoadVisualHistory, m_callVisualHistory)
    End Sub

    Private Sub hyperLinkHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        UserAction(AddressOf TaskLoadHelpPage, m_callHelpPage)
    End Sub

    ''' <summary>
    ''' "Parallel Search" acts as placeholder text: focusing the box clears it and switches to
    ''' black. Text the user typed that equals the placeholder is cleared as well.
    ''' </summary>
    Private Sub txtSearch_GotFocus(sender As Object, e As RoutedEventArgs)
        If txtSearch.Text = "Parallel Search" Then
            txtSearch.Foreground = Media.Brushes.Black
            txtSearch.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' An empty box gets the placeholder back, shown in CornflowerBlue to set it apart from typed
    ''' text.
    ''' </summary>
    Private Sub txtSearch_LostFocus(sender As Object, e As RoutedEventArgs)
        If txtSearch.Text = "" Then
            txtSearch.Text = "Parallel Search"
            txtSearch.Foreground = Media.Brushes.CornflowerBlue
        End If
    End Sub

    ''' <summary>
    ''' Hover also clears the placeholder (see MouseEnter), so leaving restores it unless the box
    ''' actually has keyboard focus.
    ''' </summary>
    Private Sub txtSearch_MouseLeave(sender As Object, e As Input.MouseEventArgs)
        If Not txtSearch.IsFocused Then
            txtSearch_LostFocus(Nothing, Nothing)
        End If
    End Sub

    Private Sub txtSearch_MouseEnter(sender As Object, e As Input.MouseEventArgs)
        txtSearch_GotFocus(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Only Enter starts the search; the text is read later, inside TaskLoadParallelSearch.
    ''' </summary>
    Private Sub txtSearch_KeyUp(sender As Object, e As Input.KeyEventArgs)
        Select Case e.Key
            Case Input.Key.Enter
                UserAction(AddressOf TaskLoadParallelSearch, m_callParallelSearch)
        End Select
    End Sub

    Private Sub textWatchVideos_Click(sender As Object, e As RoutedEventArgs)
        UserAction(AddressOf TaskLoadVideosPage, m_callVideosPage)
    End Sub

    ''' <summary>
    ''' Loads the home group once at startup to get its label and any error message. The error is
    ''' kept in m_errorMessage so TaskLoadHomeGroup can show it later instead of loading again.
    ''' </summary>
    Private Sub DisplayHomeGroupMessage()

        Dim db As New DBHandler()
        Dim lastError As Exception = Nothing
        m_errorMessage = ""
        Dim homeGroupList As Collections.ObjectModel.Collection(Of SavedTab) = Nothing
        txtHomeGroup.Text = db.LoadHomeGroup(homeGroupList, hSearch, m_errorMessage, lastError)

        ' An empty result falls back to the default caption.
        If txtHomeGroup.Text = "" Then
            txtHomeGroup.Text = "HOME GROUP"
        End If
    End Sub


    Dim m_TooltipsVisible As Boolean
    ''' <summary>
    ''' Applies the global text-description setting to the tooltip state of each startup control.
    ''' The first call always applies it. Later calls do nothing unless the setting changed since
    ''' the last run. Example: the setting is False at start, so tooltips are disabled; while it
    ''' stays False, later Activated events return early.
    ''' </summary>
    Public Sub SwitchTooltipsVisibility()
        Static tooltipsInitialized As Boolean
        'For first time, when the window was created, it is necessary to animate all the elements - even if the value from the settings file is false
        If Not tooltipsInitialized Then
            tooltipsInitialized = True
        Else
            ' m_TooltipsVisible records the setting applied last time, so a call with the same
            ' value is a no-op.
            If m_TooltipsVisible = g_boDisplayTextDescriptionsUnderButtons Then
                Return
            End If
        End If
        ' Each control is written only when its current state differs from the setting.
        If ToolTipService.GetIsEnabled(txtHomeGroup) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(txtHomeGroup, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(btnLastVisited) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(btnLastVisited, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(btnHomeGroup) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(btnHomeGroup, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(txtHomeGroup) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(txtHomeGroup, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(btnBlank) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(btnBlank, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(btnVisualHistory) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(btnVisualHistory, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(btnAdvertisement) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(btnAdvertisement, g_boDisplayTextDescriptionsUnderButtons)
        If ToolTipService.GetIsEnabled(txtSearch) <> g_boDisplayTextDescriptionsUnderButtons Then ToolTipService.SetIsEnabled(txtSearch, g_boDisplayTextDescriptionsUnderButtons)

        m_TooltipsVisible = g_boDisplayTextDescriptionsUnderButtons
    End Sub

    Dim m_timer As New Forms.Timer()

    ' Variables to communicate through different threads
    Dim m_actionMade As Object = False
    ''' <summary>
    ''' Read by the replay thread and written from the UI thread to stop it. Every Task* method
    ''' clears it, so a task run on any path also ends the polling.
    ''' </summary>
    Dim m_continueActionsThread As Object = True
    Dim m_callAdvertisement As Boolean = False
    Dim m_callBlank As Boolean = False
    Dim m_callLastVisited As Boolean = False
    Dim m_callHomeGroup As Boolean = False
    Dim m_callHelpPage As Object = False
    Dim m_callParallelSearch As Object = False
    Dim m_callPresetsPage As Object = False
    Dim m_callVideosPage As Object = False
    Dim m_callVisualHistory As Boolean = False
    Dim m_errorMessage As String = ""
    Dim m_mainWindowStartedLoading As Boolean = False

    ''' <summary>
    ''' Runs the task immediately if the main window is ready. Otherwise only the first click before
    ''' readiness is stored: m_actionMade blocks any later ones, so the replay thread runs exactly
    ''' that choice. callVariable is ByRef so the matching m_call* field is set.
    ''' </summary>
    Private Sub UserAction(ByVal action As UserActionDeletage, ByRef callVariable As Boolean)
        If App.Instance.m_startupLogic.m_mainWindowIsReady Then
            action()
        Else
            If m_actionMade = False Then
                m_actionMade = True
                callVariable = True
            End If
        End If
    End Sub

    ' --------------------------------------------------------------------------
    '  Thread handling
    ' --------------------------------------------------------------------------

    ' This threads is just waiting until the main window is created
    Private Sub ThreadClose()
        ' Polls every 100 ms until StartupLogic has recorded a main window, then closes every main
        ' window and exits.
        Dim continueFlag As Boolean = True
        While continueFlag
            If App.Instance.m_startupLogic.m_mainWindow IsNot Nothing Then
                App.Instance.m_startupLogic.CloseMainWindows()
                continueFlag = False
            Else
                Thread.Sleep(100)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Background loop that replays the single click stored by UserAction once the main window is
    ''' ready. The If/ElseIf order sets the priority, but only one flag is ever set because of
    ''' m_actionMade.
    ''' </summary>
    Private Sub ThreadUserActions()

        ' The flag is re-read only after each sleep. A stop request that arrives while a task is
        ' being replayed has no effect, because the loop ends anyway.
        Dim continueFlag As Object = m_continueActionsThread
        While (continueFlag)
            If (App.Instance.m_startupLogic.m_mainWindowIsReady And m_actionMade = True) Then
                If m_callAdvertisement Then
                    TaskLoadAdvertiseBusiness()
                ElseIf m_callBlank Then
                    TaskBlank()
                ElseIf m_callLastVisited Then
                    TaskLastSaved()
                ElseIf m_callHomeGroup Then
                    TaskLoadHomeGroup()
                ElseIf m_callHelpPage Then
                    TaskLoadHelpPage()
                ElseIf m_callParallelSearch Then
                    TaskLoadParallelSearch()
                ElseIf m_callPresetsPage Then
                    TaskLoadPresetsPage()
                ElseIf m_callVideosPage Then
                    TaskLoadVideosPage()
                ElseIf m_callVisualHistory Then
                    TaskLoadVisualHistory()
                End If
                ' The thread ends after one replay, whether or not the task succeeded.
                continueFlag = False

            Else
                Thread.Sleep(100)
                continueFlag = m_continueActionsThread
            End If
        End While
    End Sub

    ' --------------------------------------------------------------------------
    '  Tasks
    ' --------------------------------------------------------------------------

    ' Main window start tasks
    Private Sub TaskLastSaved()
        ' BeginInvoke queues the load on the main window's own thread, since that window belongs
        ' to a different dispatcher than the caller. The same pattern is used by each task below.
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadAutoSavedGroup))
        m_continueActionsThread = False
    End Sub

    Private Sub TaskBlank()
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadEmptyEnvironment))
        m_continueActionsThread = False
    End Sub

    ''' <summary>
    ''' Uses the error captured at startup first. If the user answers Yes, it falls back to the
    ''' blank environment through the normal click path.
    ''' </summary>
    Private Sub TaskLoadHomeGroup()
        If m_errorMessage.Length > 0 Then
            If MessageBox.Show(m_errorMessage, App.Name, MessageBoxButton.YesNo, MessageBoxImage.Error) = MessageBoxResult.Yes Then
                btnBlank_Click(Nothing, Nothing)
            End If
        Else
            Dim db As New DBHandler()
            Dim lastError As Exception = Nothing
            Dim errorMessage As String = ""
            Dim hSearch As Collections.ObjectModel.Collection(Of String) = Nothing
            Dim homeGroupList As Collections.ObjectModel.Collection(Of SavedTab) = Nothing
            db.LoadHomeGroup(homeGroupList, hSearch, errorMessage, lastError)
            ' A Nothing list means no home group is scheduled. Here m_continueActionsThread is
            ' left set, and only an information message is shown.
            If homeGroupList Is Nothing Then
                Dim temstr As String = "Home Group is not set for the current day and time. " & vbCrLf & "You can schedule it using the ""Home Page Scheduler"" of main menu"
                MessageBox.Show(temstr, App.Name, MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                ' The list is passed as the single argument of LoadHomeGroup on the main window
                ' thread.
                App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadHomeGroup), homeGroupList)
                m_continueActionsThread = False
            End If
        End If
    End Sub

    Private Sub TaskLoadAdvertiseBusiness()
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadAdvertiseBusiness))
        m_continueActionsThread = False

    End Sub

    Private Sub TaskLoadHelpPage()
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadHelpPage))
        m_continueActionsThread = False
    End Sub

    Private Sub TaskLoadParallelSearch()
        ' May run on the replay thread, so the text is read through the text box's own dispatcher,
        ' blocking until the UI thread returns it.
        Dim searchText As String = CStr(txtSearch.Dispatcher.Invoke(New Func(Of String)(Function() txtSearch.Text)))
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ParameterizedThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadParallelSearch), searchText)
        m_continueActionsThread = False
    End Sub

    Private Sub TaskLoadPresetsPage()
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadPresetsPage))
        m_continueActionsThread = False
    End Sub

    Private Sub TaskLoadVideosPage()
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadVideosPage))
        m_continueActionsThread = False
    End Sub

    Private Sub TaskLoadVisualHistory()
        App.Instance.m_startupLogic.m_mainWindow.Dispatcher.BeginInvoke(New ThreadStart(AddressOf App.Instance.m_startupLogic.m_mainWindow.LoadVisualHistory))
        m_continueActionsThread = False
    End Sub

End Class

''' <summary>
''' Carries the startup window reference to the main window thread through Thread.Start. The other
''' fields are left at their False defaults here.
''' </summary>
Public Class StartupInfo
    Public startupWnd As StartupOption
    Public m_buttonPressed As Object = False
    Public m_loadBlank As Object = False
    Public m_hideCommandIsSent As Object = False
End Class

''' <summary>
''' Builds main windows on separate STA threads and tracks them. The fields are public and are read
''' from the startup window's UI and worker threads.
''' </summary>
Public Class StartupLogic
    ''' <summary>
    ''' Polled by StartupOption.UserAction and ThreadUserActions to decide whether to run a task now
    ''' or defer it.
    ''' </summary>
    Public m_mainWindowIsReady As Boolean = False
    Public m_threadOfMainWindow As Thread
    ''' <summary>
    ''' Every main window created so far. CloseMainWindows and ShutDownThreads go through this list;
    ''' m_mainWindow holds only the latest one.
    ''' </summary>
    Public m_mainWindows As New List(Of MainWindow)
    Public m_mainWindow As MainWindow = Nothing

    ''' <summary>
    ''' Each call replaces m_threadOfMainWindow, so the field holds only the most recently started
    ''' thread.
    ''' </summary>
    Public Sub CreateMainWindow()
        m_threadOfMainWindow = New Thread(AddressOf MainWindowThread)
        ' WPF windows need an STA thread, and this must be set before Start.
        m_threadOfMainWindow.SetApartmentState(ApartmentState.STA)
        Dim info As New StartupInfo()
        info.startupWnd = App.Instance.m_startupWindow
        m_threadOfMainWindow.Start(info)
    End Sub

    ''' <summary>
    ''' Runs on the new thread, which owns the window for its whole life. Show followed by Hide
    ''' creates and loads the window while leaving it out of sight and minimized.
    ''' </summary>
    Private Sub MainWindowThread(ByVal info As StartupInfo)
        ' Thread that initializes a main application window
        Dim WndTemp As New MainWindow(False, False, False)
        WndTemp.WindowState = WindowState.Minimized

        WndTemp.Show()
        WndTemp.Hide()

        WndTemp.SetStartupInfo(info)
        ChangeTooltipsSettings()

        m_mainWindows.Add(WndTemp)
        ' m_mainWindow is assigned before the ready flag, so code that sees the flag can use it
        ' for tasks.
        m_mainWindow = WndTemp

        m_mainWindowIsReady = True
        ' Blocks and runs this thread's message loop. It returns only when ShutDownThreads calls
        ' InvokeShutdown for this window's dispatcher.
        System.Windows.Threading.Dispatcher.Run()
    End Sub

    Public Sub CreateSecondMainWindow()
        m_threadOfMainWindow = New Thread(AddressOf SecondMainWindowThread)
        m_threadOfMainWindow.SetApartmentState(ApartmentState.STA)
        Dim info As New StartupInfo()
        info.startupWnd = App.Instance.m_startupWindow
        m_threadOfMainWindow.Start(info)
    End Sub

    ''' <summary>
    ''' Same thread setup as MainWindowThread, except the window is not shown and hidden here, and
    ''' LoadOptions is called. It also adds a window to m_mainWindows rather than replacing the
    ''' earlier one.
    ''' </summary>
    Private Sub SecondMainWindowThread(ByVal info As StartupInfo)
        ' Thread that initializes a main application window
        Dim WndTemp As New MainWindow(False, False, False)
        WndTemp.WindowState = WindowState.Minimized

        WndTemp.SetStartupInfo(info)
        ChangeTooltipsSettings()
        WndTemp.LoadOptions()

        m_mainWindowIsReady = True

        m_mainWindows.Add(WndTemp)
        m_mainWindow = WndTemp
        System.Windows.Threading.Dispatcher.Run()
    End Sub

    ''' <summary>
    ''' Each window belongs to its own thread, so Close(True) is run through that window's
    ''' dispatcher. Invoke waits for each close before moving on to the next window.
    ''' </summary>
    Public Sub CloseMainWindows()
        For Each Wnd As MainWindow In m_mainWindows
            Wnd.Dispatcher.Invoke(New ThreadStart(Sub() Wnd.Close(True)))
        Next
    End Sub

    ''' <summary>
    ''' Ends the Dispatcher.Run loop of each main window thread, which lets those threads finish.
    ''' </summary>
    Public Sub ShutDownThreads()
        For Each Wnd As MainWindow In m_mainWindows
            Wnd.Dispatcher.InvokeShutdown()
        Next
    End Sub

End Class
