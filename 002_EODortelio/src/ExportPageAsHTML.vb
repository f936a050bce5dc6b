Imports System.IO
Imports System.IO.Path
''' <summary>
''' Exports the current page to an .html file on the background worker. HandleSavingAndExporting
''' reports the result.
''' </summary>
Public Class ExportPageAsHTML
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
        dlg.FileName = MakeAValidFileName(m_webView.Title) + ".html"
        dlg.DefaultExt = ".html"  ' Default file extension
        dlg.InitialDirectory = g_s_Folder_Quotes
        dlg.Filter = "HTML documents (*.html)|*.html" ' Filter files by extension
        ' Show save file dialog box
        Try
            ' Cancel or a thrown exception both leave result False.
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
            sw.SetText("Exporting page to an HTML file")
            sw.Show()

            strFileName = dlg.FileName
            ' Unlike the PDF, Word and RTF tasks, the target file comes before the URL here.
            args(0) = "ExportPageToHTML"
            args(1) = strFileName
            args(2) = m_webView.Url
            sebw.RunWorkerAsync(args)

            ' Stays True until HandleSavingAndExporting runs.
            GoToCheckResultOfExportingToHTML = True  '  let the main program go and check for the results of our work
            ' The folder is shared with the other page exports for the next dialog.
            g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(dlg.FileName)
        Else
            Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
        End If
    End Sub
    ''' <summary>
    ''' Expects sw from Export. A result whose text is "True" is success; any other value is shown
    ''' as the error text.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)
        sebw = Nothing
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Exporting page to an HTML file")
        Else
            MsgBox(m_SavingOrConversionResult, MsgBoxStyle.Exclamation, "Error exporting page to an HTML document")
        End If
        '
        '  all done, turn off the "I'm thinking... wait" screen
        '
        sw.Hide()
        sw = Nothing
        GoToCheckResultOfExportingToHTML = False
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
