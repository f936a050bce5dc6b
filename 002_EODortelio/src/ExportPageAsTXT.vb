' Exports the current page as plain text in two steps. Export shows the save dialog, opens a
' status window and starts a BackgroundWorker with a task name, the target path and the live
' WebView. It also sets a ten-second countdown on a one-second timer and raises the check flag.
' HandleSavingAndExporting later reports m_SavingOrConversionResult, closes the status window and
' clears the flag.
Imports System.IO
Imports System.IO.Path
Public Class ExportPageAsTXT
    Inherits ExportBase
    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As EO.WebBrowser.WebView, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
    End Sub
    Public Overrides Sub Export()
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
            ' If ShowDialog throws, result stays False and the cancel branch below runs.
            result = dlg.ShowDialog()
        Catch ex As Exception
            MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
        End Try
        ' Process save file dialog box results 
        If (result) Then
            sw = New StatusWindow()
            sebw = New ComponentModel.BackgroundWorker
            sw.Owner = Me.m_ownerWindow
            sw.SetDimensions()
            sw.SetText("Exporting page to a TXT document")
            sw.Show()
            strFileName = dlg.FileName
            ' args holds, in order, the task name, the file path and the WebView object itself
            ' rather than its URL.
            args(0) = "ExportPageToTXT"
            args(1) = strFileName
            args(2) = m_webView
            sebw.RunWorkerAsync(args)
            ' The countdown starts at 10 and ItsTimer ticks once per second.
            intSecondsLeftForExportingPageToTXT = 10
            ItsTimer.Interval = New TimeSpan(0, 0, 1)
            ItsTimer.IsEnabled = True
            ' This flag lets the main program go and check for the worker's result.
            GoToCheckResultOfExportingToTXT = True
            g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(dlg.FileName)
        Else
            Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
        End If
    End Sub
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)
        ' Needs sw to still be the status window created by Export, because sw.Hide is called on
        ' it below.
        sebw = Nothing
        ' The result is compared as text, so only a value whose ToString is "True" counts as
        ' success. Anything else is shown as the error message.
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Exporting page to a TXT document")
        Else
            MsgBox(m_SavingOrConversionResult, MsgBoxStyle.Exclamation, "Error exporting page to a TXT document")
        End If
        '
        '  all done, turn off the "I'm thinking... wait" screen
        '
        sw.Hide()
        sw = Nothing
        ' Clearing the flag ends result checking for this export.
        GoToCheckResultOfExportingToTXT = False
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
