' Restores the main window from the saved group named "Auto Save". MainWindowConfig loads that
' group and its tab list through DBHandler and marks itself loaded. RestorePosition then applies
' the saved window state; for a normal window it also applies the saved bounds, clamped to the
' screen origin and the minimum size. LastSavedLoading applies saved scroll offsets to a web view
' once its page has finished loading.
Imports EO.WebBrowser
Imports EO.WebBrowser.DOM
Imports System.Collections.ObjectModel
Imports System.Timers
Imports System.Windows
Imports System.Windows.Threading
Imports System.ComponentModel
Imports EO.WebEngine
Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Xps.Serialization
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging

Partial Public Class MainWindow
    Inherits System.Windows.Window
    Implements IMyWindow

    Public Delegate Sub WindowInitialisedEventHandler()

End Class 'MainWindow

Public Class MainWindowConfig
    Public m_tabList As Collection(Of SavedTab)
    Public m_savedGroup As SavedGroup
    Private m_window As MainWindow
    Private m_loaded = False

    Public ReadOnly Property Loaded As Boolean
        Get
            Return m_loaded
        End Get
    End Property

    Public Sub New(ByVal mainWindow As MainWindow)
        m_window = mainWindow
    End Sub

    Public Sub Load()
        Dim dbHandler = New DBHandler()
        Dim exception As Exception = Nothing
        m_savedGroup = dbHandler.LoadSavedGroup("Auto Save", m_tabList, exception)
        If exception IsNot Nothing Then
        End If
        ' This is set even when exception is not Nothing, so Loaded tells that a load was
        ' attempted, not that it succeeded.
        m_loaded = True
    End Sub

    Public Sub RestorePosition()
        If m_savedGroup IsNot Nothing Then
            ' The window is reset to Normal first, so a saved state that matches no case leaves it
            ' normal rather than in its current state.
            m_window.WindowState = WindowState.Normal

            Select Case m_savedGroup.WindowState
                Case "Normal"
                    m_window.WindowState = WindowState.Normal
                    ' Negative coordinates are clamped to zero, so a saved Top of -8 restores at
                    ' 0; height and width never drop below the window's minimums.
                    m_window.Top = Math.Max(m_savedGroup.Top, 0)
                    m_window.Left = Math.Max(m_savedGroup.Left, 0)
                    m_window.Height = Math.Max(m_savedGroup.Height, m_window.MinHeight)
                    m_window.Width = Math.Max(m_savedGroup.Width, m_window.MinWidth)

                Case "Maximized"
                    m_window.WindowState = WindowState.Maximized

                Case "Minimized"
                    m_window.WindowState = WindowState.Minimized

            End Select

        End If
    End Sub

    Public Sub LoadConfig(Optional ByVal slowly As Boolean = False)
    End Sub

End Class 'MainWindowConfig

Class LastSavedLoading
    Private m_xScrollOffset As Integer
    Private m_yScrollOffset As Integer
    Private m_webView As WebView

    Public Sub SetScrollOffsets(ByVal webView As WebView, ByVal xScrollOffset As Integer, ByVal yScrollOffset As Integer)
        m_xScrollOffset = xScrollOffset
        m_yScrollOffset = yScrollOffset

        m_webView = webView
        ' Scrolling waits for LoadCompleted because the page must exist before it can be scrolled.
        AddHandler webView.LoadCompleted, AddressOf LoadCompleted
    End Sub

    Private Sub LoadCompleted(ByVal sender As Object, ByVal e As EO.WebBrowser.LoadCompletedEventArgs)
        ' Unsubscribing first means the offsets are applied once, and later navigations in the
        ' same view keep their own scroll position.
        RemoveHandler m_webView.LoadCompleted, AddressOf LoadCompleted
        m_webView.SetScrollOffset(m_xScrollOffset, m_yScrollOffset)
    End Sub


End Class

Public Class HyperTouchInfo
End Class

Class SavedFocus
    Public m_txtUrlFocused = False
End Class
