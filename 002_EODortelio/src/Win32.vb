Imports System.Runtime.InteropServices

'Win32 functions used for the single-instance semaphore, window placement and focus
Public Class Win32
    ''' <summary>
    ''' Matches the Win32 SECURITY_ATTRIBUTES structure field for field. Whenever one is passed to
    ''' the API, nLength has to hold its marshalled size.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure SecurityAttributes
        Public nLength As Integer
        Public lpSecurityDescriptor As IntPtr
        Public bInheritHandle As Boolean
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    ''' <summary>
    ''' Matches the Win32 WINDOWPLACEMENT structure. Set length to Marshal.SizeOf of this structure
    ''' before calling GetWindowPlacement, or the call fails. rcNormalPosition holds the restored
    ''' bounds, and it keeps them even while the window is minimized or maximized.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure WINDOWPLACEMENT
        Public length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public rcNormalPosition As RECT
    End Structure

    ''' <summary>
    ''' Auto selects the Unicode entry point. OpenSemaphore returns IntPtr.Zero when no semaphore
    ''' has that name, so a non-zero handle means the name already exists. Each handle from
    ''' OpenSemaphore or CreateSemaphore has to be released with CloseHandle.
    ''' </summary>
    Public Declare Auto Function OpenSemaphore Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal lpName As String) As IntPtr
    Public Declare Auto Function CreateSemaphore Lib "kernel32" (ByVal lpSemaphoreAttributes As IntPtr, ByVal lInitialCount As Integer, ByVal lMaximumCount As Integer, ByVal lpName As String) As IntPtr
    Public Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean
    Public Declare Function GetForegroundWindow Lib "user32" () As IntPtr
    Public Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    Public Declare Function GetWindowRect Lib "user32" (ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    Public Declare Function GetWindowPlacement Lib "user32" (ByVal hWnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Boolean
    Public Declare Function SetCursorPos Lib "user32" (ByVal X As Integer, ByVal Y As Integer) As Boolean
End Class
