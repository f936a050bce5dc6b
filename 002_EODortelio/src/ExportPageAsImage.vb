' Takes a screenshot of the area the browser view covers on screen and saves it as a bitmap file
' the user picks. Export does all of this at once, with no background worker. It reads the view's
' window rectangle and copies those screen pixels into a Bitmap. It then plays a shutter sound,
' shows a save dialog opened in the screenshots folder, and writes the file only when the dialog
' is confirmed.
Imports System.IO
Imports System.IO.Path
Imports System.Drawing.Imaging
Imports System.Drawing
Public Class ExportPageAsImage
    Inherits ExportBase
    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As EO.WebBrowser.WebView, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
    End Sub
    Public Overrides Sub Export()
        Try
            Dim rct As Win32.RECT
            Win32.GetWindowRect(m_webView.Handle, rct)
            ' GetWindowRect returns screen coordinates of the edges, so size is a difference: Left
            ' 100 and Right 900 give a width of 800.
            Dim bounds As Rectangle = New Rectangle(rct.Left, rct.Top, rct.Right - rct.Left, rct.Bottom - rct.Top)
            Using image As Bitmap = New Bitmap(bounds.Width, bounds.Height)
                Using gfx As Graphics = Graphics.FromImage(image)
                    ' CopyFromScreen copies whatever is visible at that spot, so a window lying
                    ' over the view ends up in the image.
                    gfx.CopyFromScreen(New System.Drawing.Point(bounds.Left, bounds.Top), System.Drawing.Point.Empty, image.Size)
                End Using
                PlaySound(App.ExeDir + "\Shutter-01.wav")
                Dim dlg As New Microsoft.Win32.SaveFileDialog()
                Dim result As Boolean
                dlg.FileName = MakeAValidFileName(m_webView.Title) + ".bmp"
                dlg.DefaultExt = ".bmp"  ' Default file extension
                dlg.InitialDirectory = g_s_Folder_My_Screenshots
                dlg.Filter = "Bitmap files (*.bmp)|*.bmp" ' Filter files by extension
                ' Show save file dialog box
                Try
                    result = dlg.ShowDialog()
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
                End Try
                ' The path is stored before the result is checked, so strFileName also changes
                ' when the dialog is cancelled.
                strFileName = dlg.FileName
                ' Process save file dialog box results
                If (result = True) Then
                    ' The chosen folder becomes the starting folder for the next screenshot.
                    g_s_Folder_My_Screenshots = System.IO.Path.GetDirectoryName(dlg.FileName)
                    image.Save(strFileName, System.Drawing.Imaging.ImageFormat.Bmp)
                    MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Creating a screen-shot of the page")
                End If
            End Using
        Catch ex As Exception
            ' Any exception from capture, sound or saving ends up here, and the foreground call
            ' below still runs.
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.YesNoCancel + MsgBoxStyle.SystemModal, "Exception")
        End Try
        ' Runs on every path: saved, cancelled or failed.
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
