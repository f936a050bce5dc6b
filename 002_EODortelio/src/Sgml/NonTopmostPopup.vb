Imports System.Runtime.InteropServices
Imports System.Windows.Controls.Primitives
Imports System.Windows.Interop

Namespace Global.Sgml
    ''' <summary>
    ''' A popup that stays in its window's place in the z-order instead of above every window, so
    ''' it does not cover other programs when the browser is behind them.
    ''' </summary>
    Public Class NonTopmostPopup
        Inherits Popup

        Private Shared ReadOnly HWND_NOTOPMOST As New IntPtr(-2)
        Private Const SWP_NOSIZE As UInteger = &H1
        Private Const SWP_NOMOVE As UInteger = &H2
        Private Const SWP_NOACTIVATE As UInteger = &H10

        <DllImport("user32.dll")>
        Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As UInteger) As Boolean
        End Function

        Protected Overrides Sub OnOpened(ByVal e As EventArgs)
            MyBase.OnOpened(e)
            Dim source = TryCast(PresentationSource.FromVisual(Child), HwndSource)
            If source IsNot Nothing Then
                SetWindowPos(source.Handle, HWND_NOTOPMOST, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE Or SWP_NOACTIVATE)
            End If
        End Sub
    End Class
End Namespace
