Imports System.IO
Imports System.IO.Path
''' <summary>
''' Saves the current page as a PDF on the background worker. HandleSavingAndExporting reports the
''' result.
''' </summary>
Public Class ExportPageAsPDF
    Inherits ExportBase
    Private m_domain As String
    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As EO.WebBrowser.WebView, _
                   ByVal domain As String, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
        m_domain = domain
    End Sub
    ' Configure save file dialog box 
    Public Overrides Sub Export()
        Dim dlg As New Microsoft.Win32.SaveFileDialog()
        Dim result As Boolean
        '
        '  create a default file name based on the title of the page
        '
        dlg.FileName = MakeAValidFileName(m_webView.Title) + ".pdf"
        dlg.DefaultExt = ".pdf"  ' Default file extension
        dlg.InitialDirectory = g_s_Folder_Quotes
        dlg.Filter = "PDF documents (*.pdf)|*.pdf" ' Filter files by extension
        ' Show save file dialog box
        Try
            ' Cancel or an exception leaves result False and takes the Else branch.
            result = dlg.ShowDialog()
        Catch ex As Exception
            MsgBox("Message: " + ex.Message, MsgBoxStyle.Information)
        End Try
        ' Process save file dialog box results
        If (result) Then
            sw = New StatusWindow()
            sebw = New ComponentModel.BackgroundWorker
            sw.Owner = Me.m_ownerWindow
            sw.SetDimensions()
            sw.SetText("Saving page as PDF document")
            ' The status window is shown before the worker starts, so it stays up for the whole
            ' job.
            sw.Show()

            strFileName = dlg.FileName
            ' Slot 1 is the page URL and slot 2 the target file. ExportPageToHTML uses the
            ' opposite order.
            args(0) = "SavePageAsPDFDocument"
            args(1) = m_webView.Url
            args(2) = strFileName
            sebw.RunWorkerAsync(args)

            GoToCheckResultOfSavingAsPDF = True  '  let the main program go and check for the results of our work
            ' The folder is remembered so the next save dialog opens there. All page exports share
            ' this folder.
            g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(dlg.FileName)
        Else
            ' Hand focus back to the owner window once the dialog closes.
            Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
        End If
    End Sub
    ''' <summary>
    ''' Needs sw set by Export. Success is a result whose text is "True"; otherwise the result
    ''' itself is shown as the message.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)
        sebw = Nothing
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to """ + strFileName + """", MsgBoxStyle.Information, "Saving page as PDF document")
        Else
            MsgBox(m_SavingOrConversionResult, MsgBoxStyle.Exclamation, "Error while saving page as PDF document")
        End If
        '
        '  all done, turn off the "I'm thinking... wait" screen
        '
        sw.Hide()
        sw = Nothing
        GoToCheckResultOfSavingAsPDF = False
        Win32.SetForegroundWindow(New Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub
End Class
