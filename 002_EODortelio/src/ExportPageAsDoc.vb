Imports System.IO
Imports System.IO.Path
''' <summary>
''' Saves the current page as a Word .doc on the background worker. HandleSavingAndExporting reports
''' the result.
''' </summary>
Public Class ExportPageAsDoc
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
        dlg.FileName = MakeAValidFileName(m_webView.Title) + ".doc"
        dlg.DefaultExt = ".doc"  ' Default file extension
        dlg.InitialDirectory = g_s_Folder_Quotes
        dlg.Filter = "MS Word documents (*.doc)|*.doc" ' Filter files by extension
        ' Show save file dialog box
        Try
            ' A cancelled or failed dialog leaves result False, so only the focus is restored.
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
            sw.SetText("Saving page as MS Word document")
            sw.Show()

            strFileName = dlg.FileName
            ' The task name comes first, then the page URL, then the target file.
            args(0) = "SavePageAsMSWordDocument"
            args(1) = m_webView.Url
            args(2) = strFileName
            sebw.RunWorkerAsync(args)

            ' This flag stays True until HandleSavingAndExporting clears it.
            GoToCheckResultOfSavingAsMSWordDocument = True  '  let the main program go and check for the results of our work
            ' Stored in the folder shared with the PDF, RTF, HTML and text exports.
            g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(dlg.FileName)
        Else
            Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
        End If
    End Sub
    ''' <summary>
    ''' sw must still be set from Export, or Hide fails. A result whose text is "True" means
    ''' success; anything else is shown as the error.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)
        sebw = Nothing
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Saving page as MS Word document")
        Else
            MsgBox(m_SavingOrConversionResult, MsgBoxStyle.Exclamation, "Error saving page as MS Word document")
        End If
        '
        '  all done, turn off the "I'm thinking... wait" screen
        '
        sw.Hide()
        sw = Nothing
        GoToCheckResultOfSavingAsMSWordDocument = False
        ' Return focus to the owner after the message box.
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
