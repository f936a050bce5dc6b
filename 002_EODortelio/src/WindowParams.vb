''' <summary>
''' Window position, size and state stored in the auto-save snapshot.
''' </summary>
Public Class WindowParams
    Public left As Integer
    Public top As Integer
    Public width As Integer
    Public height As Integer
    Public windowState As System.Windows.WindowState
End Class
