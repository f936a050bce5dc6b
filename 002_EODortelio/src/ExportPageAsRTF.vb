Imports System.IO
Imports System.IO.Path
''' <summary>
''' Saves the current page as RTF on the background worker. HandleSavingAndExporting reports the
''' result.
''' </summary>
Public Class ExportPageAsRTF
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
        dlg.FileName = MakeAValidFileName(m_webView.Title) + ".rtf"
        dlg.DefaultExt = ".rtf"  ' Default file extension
        dlg.InitialDirectory = g_s_Folder_Quotes
        dlg.Filter = "RTF documents (*.rtf)|*.rtf" ' Filter files by extension
        ' Show save file dialog box
        Try
            ' An exception here leaves result False, so no job is started.
            result = dlg.ShowDialog()
        Catch ex As Exception
            MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
        End Try
        ' Process save file dialog box results
        If (result) Then
            ' Save document
            sw = New StatusWindow()
            sebw = New ComponentModel.BackgroundWorker
            sw.Owner = Me.m_ownerWindow
            sw.SetDimensions()
            sw.SetText("Saving page as an RTF document")
            sw.Show()

            strFileName = dlg.FileName
            ' The task name comes first, then the URL, then the target file, the same order as the
            ' PDF and Word exports.
            args(0) = "ExportPageToRTF"
            args(1) = m_webView.Url
            args(2) = strFileName
            sebw.RunWorkerAsync(args)

            ' The flag is set after the worker starts and cleared only in
            ' HandleSavingAndExporting.
            GoToCheckResultOfExportingToRTF = True  '  let the main program go and check for the results of our work
            ' The next save dialog for any page export opens in this folder.
            g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(dlg.FileName)
        Else
            Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
        End If
    End Sub
    ''' <summary>
    ''' Requires a job started by Export, because sw is hidden and released here. Only a result
    ''' whose text is "True" counts as success.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)
        sebw = Nothing
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Saving page as an RTF document")
        Else
            MsgBox(m_SavingOrConversionResult, MsgBoxStyle.Exclamation, "Error saving page as an RTF document")
        End If
        '
        '  all done, turn off the "I'm thinking... wait" screen
        '
        sw.Hide()
        sw = Nothing
        GoToCheckResultOfExportingToRTF = False
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
