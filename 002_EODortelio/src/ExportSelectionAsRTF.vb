' Exports the selected HTML as an RTF document. Export needs a non-empty m_html. It asks for a
' .rtf path, shows a StatusWindow, starts a new BackgroundWorker with args and raises
' GoToCheckResultOfExportingToRTF. HandleSavingAndExporting then reports
' m_SavingOrConversionResult, hides the status window, lowers the flag and returns focus to the
' owner window, so it has to come after a started Export.
Imports System.Windows
Imports EO.WebBrowser
Imports EO.Pdf


Public Class ExportSelectionAsRTF
    Inherits ExportBase

    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As WebView, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
    End Sub

    Public Overrides Sub Export()
        ' Nothing equals "" in a Visual Basic string comparison, so an unset selection gets this
        ' prompt too.
        If m_html = "" Then
            MessageBox.Show("Please highlight the content to export!", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else
            ' Display a Save dialog box
            Dim sdb As New Microsoft.Win32.SaveFileDialog()

            sdb.FileName = modMain.MakeAValidFileName(m_webView.Title) + ".rtf"
            sdb.DefaultExt = ".rtf"
            sdb.InitialDirectory = g_s_Folder_Quotes
            sdb.Filter = "RTF documents (*.rtf)|*.rtf"

            Dim result As Boolean
            Try
                ' When ShowDialog throws, result remains False and no job is started.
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

                sw.SetText("Saving selection as an RTF document")
                sw.Show()

                strFileName = sdb.FileName

                ' The slot order is task name, HTML, then target path.
                args(0) = "ExportSelectionToRTF"
                args(1) = m_html
                args(2) = strFileName

                sebw.RunWorkerAsync(args)

                GoToCheckResultOfExportingToRTF = True

                ' The folder of the chosen file becomes the starting folder for the next save
                ' dialog.
                g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameters go unused, and sw must be the window Export showed, because it is hidden and
    ''' cleared here.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As WebView, ByVal strTask As String, Optional ClearStaticVariables As Boolean = False)
        sebw = Nothing

        ' Success is a result whose string form is "True". Anything else, such as an exception
        ' message, is shown as the error.
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Saving selection as an RTF document")
        Else
            MsgBox(m_SavingOrConversionResult, vbExclamation, "Error saving selection as an RTF document")
        End If

        sw.Hide()
        sw = Nothing

        GoToCheckResultOfExportingToRTF = False

        Win32.SetForegroundWindow(New Windows.Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub

End Class
