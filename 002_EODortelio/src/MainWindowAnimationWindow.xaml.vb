' A small window that shows an image at half its natural size and hides itself six seconds after
' PlayAnimation is called. The timer is created in the constructor, started only by PlayAnimation
' and stopped by its first tick.
Imports System.Windows
Imports System.Windows.Threading
Imports EO
Partial Public Class MainWindowAnimationWindow
    Inherits Window
    Private m_timer As DispatcherTimer
    Public m_positionInitialized As Object = False
    Public Sub New()
        InitializeComponent()
        m_timer = New DispatcherTimer
        AddHandler m_timer.Tick, AddressOf TimerEvent
        m_timer.Interval = New System.TimeSpan(0, 0, 6)
    End Sub
    Public Sub PlayAnimation()
        m_timer.Start()
    End Sub
    Private Sub TimerEvent(ByVal sender As Object, ByVal e As EventArgs)
        Me.Visibility = Visibility.Hidden
        ' Stopping on the first tick makes the hide happen once. Calling PlayAnimation again
        ' restarts the full six seconds.
        m_timer.Stop()
    End Sub
    Private Sub img_AnimationLoaded(sender As Object, e As RoutedEventArgs)
        Dim iWidth As Integer
        Dim iHeight As Integer
        ' Storing the halved size in an Integer rounds it, so a width of 301 becomes 150.
        iWidth = img.Source.Width / 2
        iHeight = img.Source.Height / 2
        img.Width = iWidth
        img.Height = iHeight
        Me.Width = iWidth
        Me.Height = iHeight
    End Sub
End Class
