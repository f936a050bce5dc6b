' Exports the selected HTML to an .html file. Export runs only when m_html is non-empty. It asks
' for a target path, shows a StatusWindow and starts a new BackgroundWorker with args, then raises
' GoToCheckResultOfExportingToHTML so that the result is checked later. HandleSavingAndExporting
' reports m_SavingOrConversionResult, hides and drops the status window, lowers the flag and
' brings the owner window forward. It relies on the sw and strFileName values that Export set.
Imports System.Windows
Imports EO.WebBrowser
Imports EO.Pdf

Public Class ExportSelectionAsHTML
    Inherits ExportBase

    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As WebView, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
    End Sub

    Public Overrides Sub Export()
        ' Nothing and "" compare equal in Visual Basic, so an unset selection also gets the
        ' prompt.
        If m_html = "" Then
            MessageBox.Show("Please highlight the content to export!", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else
            ' Display a Save dialog box
            Dim sdb As New Microsoft.Win32.SaveFileDialog()

            sdb = New Microsoft.Win32.SaveFileDialog()
            sdb.FileName = modMain.MakeAValidFileName(m_webView.Title) + ".html"
            sdb.DefaultExt = ".html"
            sdb.InitialDirectory = g_s_Folder_Quotes
            sdb.Filter = "HTML documents (*.html)|*.html"

            Dim result As Boolean
            Try
                ' A throwing dialog leaves result False, so the export is skipped after the
                ' message.
                result = sdb.ShowDialog().Value
            Catch ex As Exception
                MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
            End Try

            ' Process Save dialog box result
            If result = True Then
                sw = New StatusWindow
                sebw = New System.ComponentModel.BackgroundWorker

                sw.Owner = m_ownerWindow
                sw.SetDimensions()

                sw.SetText("Exporting selection to an HTML file")
                sw.Show()

                strFileName = sdb.FileName

                ' This task takes the path in args(1) and the HTML in args(2), the reverse of the
                ' Word, PDF and RTF selection tasks.
                args(0) = "ExportSelectionToHTML"
                args(1) = strFileName
                args(2) = m_html

                sebw.RunWorkerAsync(args)

                GoToCheckResultOfExportingToHTML = True

                ' Remembers the chosen folder: "D:\Out\x.html" becomes "D:\Out" for the next
                ' dialog.
                g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' Call this only after Export has started a job: sw.Hide below needs the status window that
    ''' Export created.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As WebView, ByVal strTask As String, Optional ClearStaticVariables As Boolean = False)
        sebw = Nothing

        ' A Boolean True and the string "True" both read as success, and any other value is
        ' displayed as the error.
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Exporting selection to an HTML file")
        Else
            MsgBox(m_SavingOrConversionResult, vbExclamation, "Error exporting selection to an HTML document")
        End If

        sw.Hide()
        sw = Nothing

        GoToCheckResultOfExportingToHTML = False

        Win32.SetForegroundWindow(New Windows.Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub

End Class
