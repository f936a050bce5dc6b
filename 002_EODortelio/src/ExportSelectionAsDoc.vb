' Saves the HTML of the current selection as a Word document in two steps. Export checks that
' m_html holds a selection, asks for a .doc path, shows a StatusWindow and starts a new
' BackgroundWorker with the task name, HTML and path packed into args. It then raises
' GoToCheckResultOfSavingAsMSWordDocument. HandleSavingAndExporting later reports
' m_SavingOrConversionResult, closes the status window, lowers the flag and returns focus to the
' owner window, so it has to follow an Export that started a job.
Imports System.Windows
Imports EO.WebBrowser
Imports EO.Pdf

Public Class ExportSelectionAsDoc
    Inherits ExportBase

    Private m_domain As String

    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As WebView, ByVal domain As String, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
        m_domain = domain
    End Sub

    Public Overrides Sub Export()
        ' In Visual Basic, Nothing compares equal to "", so an unset selection and an empty one
        ' both get the prompt, and no dialog opens.
        If m_html = "" Then
            MessageBox.Show("Please highlight the content to export!", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else
            ' Display a Save dialog box
            Dim sdb As New Microsoft.Win32.SaveFileDialog()

            sdb.FileName = modMain.MakeAValidFileName(m_webView.Title) + ".doc"
            sdb.DefaultExt = ".doc"
            sdb.InitialDirectory = g_s_Folder_Quotes
            sdb.Filter = "MS Word documents (*.doc)|*.doc"

            Dim result As Boolean
            Try
                ' If ShowDialog throws, result keeps its default False, so the message is shown
                ' and no job is started.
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

                sw.SetText("Saving selection as MS Word document")
                sw.Show()

                strFileName = sdb.FileName

                ' The slot order here is task name, then HTML, then target path.
                args(0) = "SaveSelectionAsMSWordDocument"
                args(1) = m_html
                args(2) = strFileName

                sebw.RunWorkerAsync(args)

                GoToCheckResultOfSavingAsMSWordDocument = True

                ' The next dialog opens in the folder just used: "C:\Docs\page.doc" leaves
                ' g_s_Folder_Quotes as "C:\Docs".
                g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' The parameters are not read here, and sw must still be the window that Export created,
    ''' because it is hidden and released below.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As WebView, ByVal strTask As String, Optional ClearStaticVariables As Boolean = False)
        sebw = Nothing

        ' Comparing the string form accepts a Boolean True or the text "True" as success, and any
        ' other value, such as an error message, is shown as the error text.
        If m_SavingOrConversionResult.ToString = "True" Then
            MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Saving page as MS Word document")
        Else
            MsgBox(m_SavingOrConversionResult, vbExclamation, "Error saving page as MS Word document")
        End If

        sw.Hide()
        sw = Nothing

        GoToCheckResultOfSavingAsMSWordDocument = False

        Win32.SetForegroundWindow(New Windows.Interop.WindowInteropHelper(m_ownerWindow).Handle)
    End Sub

End Class
