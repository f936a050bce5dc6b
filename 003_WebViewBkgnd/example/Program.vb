' The calling program's part, and no more: its own window, then WebViewBkgnd.frmWinForm.FormService with
' the arguments address [left top width height topmost onlyoneform], and that window as owner.
Imports System.Windows.Forms

Module Program
    Sub Main(ByVal args() As String)
        Dim host As New Form With {.Text = "Caller"}
        host.Show()
        Dim arg = Function(i As Integer, dflt As String) If(args.Length > i, args(i), dflt)
        WebViewBkgnd.frmWinForm.FormService(CInt(arg(1, "100")), CInt(arg(2, "100")), CInt(arg(3, "560")), CInt(arg(4, "330")),
                                            arg(0, ""), CBool(arg(5, "True")), CBool(arg(6, "True")), host.Handle)
        Application.Run(host)
    End Sub
End Module
