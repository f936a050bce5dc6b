' Saves the highlighted text to a .txt file the user picks. Export refuses to go on while m_text
' is empty. Otherwise it shows the save dialog and passes the task name, the target path and the
' selected text to a BackgroundWorker while a status window is shown. It uses the same TXT check
' flag and ten-second countdown as the page-to-text export. HandleSavingAndExporting reports the
' outcome and clears that shared flag.
Imports System.IO
Public Class ExportSelectionAsTXT
    Inherits ExportBase
    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As EO.WebBrowser.WebView, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
    End Sub
    Public Overrides Sub Export()
        ' m_text must hold the selection before Export is called. An empty string stops here, with
        ' no dialog and no worker.
        If (m_text = "") Then
            MessageBox.Show("Please highlight the content to export!", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else
            Dim dlg As New Microsoft.Win32.SaveFileDialog()
            Dim result As Boolean
            '
            '  create a default file name based on the title of the page
            '
            dlg.FileName = MakeAValidFileName(m_webView.Title) + ".txt"
            dlg.DefaultExt = ".txt"  ' Default file extension
            dlg.InitialDirectory = g_s_Folder_Quotes
            dlg.Filter = "Text documents (*.txt)|*.txt" ' Filter files by extension
            ' Show save file dialog box
            Try
                result = dlg.ShowDialog()
            Catch ex As Exception
                MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
            End Try
            ' Process save file dialog box results 
            If (result) Then
                ' Reached only on a confirmed dialog. Cancelling does nothing more, not even a
                ' foreground call.
                sw = New StatusWindow()
                sebw = New ComponentModel.BackgroundWorker
                sw.Owner = Me.m_ownerWindow
                sw.SetDimensions()
                sw.SetText("Exporting selection to a TXT document")
                sw.Show()
                strFileName = dlg.FileName
                args(0) = "ExportSelectionToTXT"
                args(1) = strFileName
                ' The selected text itself is sent, not the view, so the worker writes what was
                ' selected at this moment.
                args(2) = m_text
                sebw.RunWorkerAsync(args)
                ' Uses the page export's countdown variable, again starting at 10 with one-second
                ' ticks.
                intSecondsLeftForExportingPageToTXT = 10
                ItsTimer.Interval = New TimeSpan(0, 0, 1)
                ItsTimer.IsEnabled = True
                ' This is the same flag the page TXT export sets and clears.
                GoToCheckResultOfExportingToTXT = True
                g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(dlg.FileName)
            End If
        End If
    End Sub
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)
        sebw = Nothing
        ' Success means the result's text is exactly "True". Any other value is shown as the
        ' error.
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Exporting selection to a TXT document")
        Else
            MsgBox(m_SavingOrConversionResult, MsgBoxStyle.Exclamation, "Error exporting selection to a TXT document")
        End If
        '
        '  all done, turn off the "I'm thinking... wait" screen
        '
        sw.Hide()
        ' Dropping the reference after hiding means a fresh status window is built for the next
        ' export.
        sw = Nothing
        GoToCheckResultOfExportingToTXT = False
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
