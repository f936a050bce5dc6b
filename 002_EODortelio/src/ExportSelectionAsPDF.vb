' Saves the selected HTML as PDF, and also drives whole-page exports, their result reports and
' page screenshots. Export passes m_html and m_domain to
' Quote.ChangeImagesPathsFromRelativeToAbsolute, asks for a .pdf path and hands the job to a new
' BackgroundWorker, raising GoToCheckResultOfSavingAsPDF. HandleSavingAndExporting both reports
' finished jobs and starts new ones. A raised GoToCheckResult flag is reported and cleared first,
' and strTask is read only when no flag is up. The shared sw, sebw, strFileName and args carry
' each job from start to report.
Imports System.Windows
Imports EO.WebBrowser
Imports EO.Pdf
Imports SautinSoft.HtmlToRtf

Public Class ExportSelectionAsPDF
    Inherits ExportBase

    ''' <summary>
    ''' Site domain passed with the selection HTML to Quote.ChangeImagesPathsFromRelativeToAbsolute
    ''' in Export.
    ''' </summary>
    Private m_domain As String

    Public Sub New(ByVal ownerWindow As Window, ByVal myWindow As IMyWindow, ByVal webView As WebView, ByVal domain As String, ByVal export As ExportManager)
        MyBase.New(ownerWindow, myWindow)
        m_webView = webView
        m_domain = domain
    End Sub

    Public Overrides Sub Export()
        ' An unset m_html equals "" in Visual Basic, so it also stops here with the prompt.
        If m_html = "" Then
            MessageBox.Show("Please highlight the content to export!", App.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        Else

            If m_html <> "" Then
                ' This runs before the dialog, so whatever the call leaves in m_html is what
                ' args(1) receives below.
                Quote.ChangeImagesPathsFromRelativeToAbsolute(m_html, m_domain)
            End If

            ' Display a Save dialog box
            Dim sdb As New Microsoft.Win32.SaveFileDialog()

            sdb.FileName = modMain.MakeAValidFileName(m_webView.Title) + ".pdf"
            sdb.DefaultExt = ".pdf"
            sdb.InitialDirectory = g_s_Folder_Quotes
            sdb.Filter = "PDF documents (*.pdf)|*.pdf"

            Dim result As Boolean
            Try
                ' If the dialog throws, result stays False and nothing is started.
                result = sdb.ShowDialog().Value
            Catch ex As Exception
                MsgBox("Message: " + ex.Message)
            End Try

            ' Process Save dialog box result
            If result = True Then
                sw = New StatusWindow
                sebw = New System.ComponentModel.BackgroundWorker

                sw.Owner = m_ownerWindow
                sw.SetDimensions()

                sw.SetText("Saving selection as PDF document")
                sw.Show()

                strFileName = sdb.FileName

                ' The slot order is task name, HTML, then path, matching the Word and RTF
                ' selection tasks.
                args(0) = "SaveSelectionAsPDFDocument"
                args(1) = m_html
                args(2) = strFileName

                sebw.RunWorkerAsync(args)

                ' The raised flag makes the next HandleSavingAndExporting call report this job
                ' instead of reading strTask.
                GoToCheckResultOfSavingAsPDF = True

                g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
            Else
            End If
        End If
    End Sub

    ''' <summary>
    ''' Serves two roles in one call: reporting a job whose flag is raised, or starting the page
    ''' task named by strTask. Only one branch runs per call.
    ''' </summary>
    Public Overrides Sub HandleSavingAndExporting(ByRef wv As WebView, ByVal strTask As String, Optional ClearStaticVariables As Boolean = False)
        ' A clearing call only empties the four cached strings and returns without touching any
        ' flag or window.
        If ClearStaticVariables = True Then
            strCurrentLocation1 = ""
            strCurrentLocation2 = ""
            strCurrentWebViewHTML = ""
            strCurrentWebViewText = ""
        Else

            ' The flags are tested in a fixed order (PDF, Word, RTF, HTML, TXT). Only the first
            ' raised one is reported and cleared, so if two were raised, the second waits for the
            ' next call.
            If GoToCheckResultOfSavingAsPDF = True Then
                sebw = Nothing

                ' A Boolean True or the text "True" counts as success, and any other value is
                ' shown as the error message.
                If m_SavingOrConversionResult.ToString = "True" Then
                    MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Saving page as PDF document")
                Else
                    MsgBox(m_SavingOrConversionResult, vbExclamation, "Error while saving page as PDF document")
                End If

                ' The report assumes sw still holds the status window that the matching start
                ' created.
                sw.Hide()
                sw = Nothing

                GoToCheckResultOfSavingAsPDF = False
            ElseIf GoToCheckResultOfSavingAsMSWordDocument = True Then
                sebw = Nothing

                If m_SavingOrConversionResult.ToString = "True" Then
                    MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Saving page as MS Word document")
                Else
                    MsgBox(m_SavingOrConversionResult, vbExclamation, "Error saving page as MS Word document")
                End If

                sw.Hide()
                sw = Nothing

                GoToCheckResultOfSavingAsMSWordDocument = False
            ElseIf GoToCheckResultOfExportingToRTF = True Then
                sebw = Nothing

                If m_SavingOrConversionResult.ToString = "True" Then
                    MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Saving page as an RTF document")
                Else
                    MsgBox(m_SavingOrConversionResult, vbExclamation, "Error saving page as an RTF document")
                End If

                sw.Hide()
                sw = Nothing

                GoToCheckResultOfExportingToRTF = False
            ElseIf GoToCheckResultOfExportingToHTML = True Then
                sebw = Nothing

                If m_SavingOrConversionResult.ToString = "True" Then
                    MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Exporting page to an HTML file")
                Else
                    MsgBox(m_SavingOrConversionResult, vbExclamation, "Error exporting page to an HTML document")
                End If

                sw.Hide()
                sw = Nothing

                GoToCheckResultOfExportingToHTML = False
            ElseIf GoToCheckResultOfExportingToTXT = True Then
                sebw = Nothing

                If m_SavingOrConversionResult.ToString = "True" Then
                    MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Exporting page to a TXT document")
                Else
                    MsgBox(m_SavingOrConversionResult, vbExclamation, "Error exporting page to a TXT document")
                End If

                sw.Hide()
                sw = Nothing

                GoToCheckResultOfExportingToTXT = False
            ElseIf wv.Url = "" Or wv.Url = "about:blank" Then
                MessageBox.Show("Web page is blank. Nothing to export!", App.Name, MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Exit Sub
            ElseIf strTask = "SavePageAsPDFDocument" Then
                Dim sdb As New Microsoft.Win32.SaveFileDialog()
                sdb.FileName = modMain.MakeAValidFileName(wv.Title) + ".pdf"
                sdb.DefaultExt = ".pdf"
                sdb.InitialDirectory = g_s_Folder_Quotes
                sdb.Filter = "PDF documents (*.pdf)|*.pdf"

                Dim ShowDialogResult As Boolean

                Try
                    ' A throwing dialog leaves ShowDialogResult False, so the task is not started.
                    ShowDialogResult = sdb.ShowDialog().Value
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Information)
                End Try

                If ShowDialogResult = True Then
                    sw = New StatusWindow
                    sebw = New System.ComponentModel.BackgroundWorker

                    sw.Owner = m_ownerWindow
                    sw.SetDimensions()

                    sw.SetText("Saving page as PDF document")
                    sw.Show()

                    strFileName = sdb.FileName

                    ' Page tasks send the page URL instead of HTML: args(1) is wv.Url and args(2)
                    ' is the path.
                    args(0) = "SavePageAsPDFDocument"
                    args(1) = wv.Url
                    args(2) = strFileName

                    sebw.RunWorkerAsync(args)

                    GoToCheckResultOfSavingAsPDF = True

                    g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
                    ' Leaving here skips SetForegroundWindow, so the status window stays in front
                    ' while the worker runs.
                    Exit Sub
                End If
            ElseIf strTask = "SavePageAsMSWordDocument" Then
                Dim sdb As New Microsoft.Win32.SaveFileDialog()
                sdb.FileName = modMain.MakeAValidFileName(wv.Title) + ".doc"
                sdb.DefaultExt = ".doc"
                sdb.InitialDirectory = g_s_Folder_Quotes
                sdb.Filter = "MS Word documents (*.doc)|*.doc"

                Dim ShowDialogResult As Boolean

                Try
                    ShowDialogResult = sdb.ShowDialog().Value
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
                End Try

                If ShowDialogResult = True Then
                    sw = New StatusWindow
                    sebw = New System.ComponentModel.BackgroundWorker

                    sw.Owner = m_ownerWindow
                    sw.SetDimensions()

                    sw.SetText("Saving page as MS Word document")
                    sw.Show()

                    strFileName = sdb.FileName

                    args(0) = "SavePageAsMSWordDocument"
                    ' The URL and path are in the same slots as the PDF page task.
                    args(1) = wv.Url
                    args(2) = strFileName

                    sebw.RunWorkerAsync(args)

                    GoToCheckResultOfSavingAsMSWordDocument = True

                    g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
                    Exit Sub
                End If
            ElseIf strTask = "ExportPageToRTF" Then
                Dim sdb As New Microsoft.Win32.SaveFileDialog()
                sdb.FileName = modMain.MakeAValidFileName(wv.Title) + ".rtf"
                sdb.DefaultExt = ".rtf"
                sdb.InitialDirectory = g_s_Folder_Quotes
                sdb.Filter = "RTF documents (*.rtf)|*.rtf"

                Dim ShowDialogResult As Boolean

                Try
                    ShowDialogResult = sdb.ShowDialog().Value
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
                End Try

                If ShowDialogResult = True Then
                    sw = New StatusWindow
                    sebw = New System.ComponentModel.BackgroundWorker

                    sw.Owner = m_ownerWindow
                    sw.SetDimensions()

                    sw.SetText("Saving page as an RTF document")
                    sw.Show()

                    strFileName = sdb.FileName

                    ' The URL goes in args(1) and the path in args(2), as with the PDF and Word
                    ' page tasks.
                    args(0) = "ExportPageToRTF"
                    args(1) = wv.Url
                    args(2) = strFileName

                    sebw.RunWorkerAsync(args)

                    GoToCheckResultOfExportingToRTF = True

                    g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
                    Exit Sub
                End If
            ElseIf strTask = "ExportPageToHTML" Then
                Dim sdb As New Microsoft.Win32.SaveFileDialog()
                sdb.FileName = modMain.MakeAValidFileName(wv.Title) + ".html"
                sdb.DefaultExt = ".html"
                sdb.InitialDirectory = g_s_Folder_Quotes
                sdb.Filter = "HTML documents (*.html)|*.html"

                Dim ShowDialogResult As Boolean

                Try
                    ShowDialogResult = sdb.ShowDialog().Value
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
                End Try

                If ShowDialogResult = True Then
                    sw = New StatusWindow
                    sebw = New System.ComponentModel.BackgroundWorker

                    sw.Owner = m_ownerWindow
                    sw.SetDimensions()

                    sw.SetText("Exporting page to an HTML file")
                    sw.Show()

                    strFileName = sdb.FileName

                    ' Unlike the other page tasks, the HTML export puts the path in args(1) and
                    ' the URL in args(2).
                    args(0) = "ExportPageToHTML"
                    args(1) = strFileName
                    args(2) = wv.Url

                    sebw.RunWorkerAsync(args)

                    GoToCheckResultOfExportingToHTML = True

                    g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
                    Exit Sub
                End If
            ElseIf strTask = "ExportPageToTXT" Then
                Dim sdb As New Microsoft.Win32.SaveFileDialog()
                sdb.FileName = modMain.MakeAValidFileName(wv.Title) + ".txt"
                sdb.DefaultExt = ".txt"
                sdb.InitialDirectory = g_s_Folder_Quotes
                sdb.Filter = "Text documents (*.txt)|*.txt"

                Dim ShowDialogResult As Boolean

                Try
                    ShowDialogResult = sdb.ShowDialog().Value
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
                End Try

                If ShowDialogResult = True Then
                    sw = New StatusWindow
                    sebw = New System.ComponentModel.BackgroundWorker

                    sw.Owner = m_ownerWindow
                    sw.SetDimensions()

                    sw.SetText("Exporting page to a TXT document")
                    sw.Show()

                    strFileName = sdb.FileName

                    args(0) = "ExportPageToTXT"
                    args(1) = strFileName
                    ' The TXT task passes the WebView object itself in args(2), not its URL.
                    args(2) = wv

                    sebw.RunWorkerAsync(args)

                    ' Sets a counter of 10 and enables ItsTimer with a one-second interval, so
                    ' about ten ticks pass while the counter is set at 10.
                    intSecondsLeftForExportingPageToTXT = 10
                    ItsTimer.Interval = New TimeSpan(0, 0, 1)
                    ItsTimer.IsEnabled = True

                    GoToCheckResultOfExportingToTXT = True

                    g_s_Folder_Quotes = System.IO.Path.GetDirectoryName(sdb.FileName)
                    Exit Sub
                End If
            ElseIf strTask = "SaveSelectionAsPDFDocument" Then
            ElseIf strTask = "SaveSelectionAsMSWordDocument" Then
            ElseIf strTask = "ExportSelectionToRTF" Then
            ElseIf strTask = "ExportSelectionToHTML" Then
            ElseIf strTask = "ExportSelectionToTXT" Then
            ElseIf strTask = "MakeScreenshot" Then
                ' The screenshot is taken on the UI thread with no worker and no flag, so it
                ' completes and reports within this call.
                Dim sdb As New Microsoft.Win32.SaveFileDialog()
                sdb.FileName = modMain.MakeAValidFileName(wv.Title) + ".bmp"
                sdb.DefaultExt = ".bmp"
                ' Screenshots use their own remembered folder, g_s_Folder_My_Screenshots, kept
                ' apart from g_s_Folder_Quotes.
                sdb.InitialDirectory = g_s_Folder_My_Screenshots
                sdb.Filter = "Bitmap files (*.bmp)|*.bmp"

                Dim ShowDialogResult As Boolean

                Try
                    ShowDialogResult = sdb.ShowDialog().Value
                Catch ex As Exception
                    MsgBox("Message: " + ex.Message, MsgBoxStyle.Exclamation)
                End Try

                If ShowDialogResult = True Then
                    ' The shutter sound plays before the capture, once the user has confirmed a
                    ' file name.
                    PlaySound(App.ExeDir + "\Shutter-01.wav")

                    strFileName = sdb.FileName
                    g_s_Folder_My_Screenshots = System.IO.Path.GetDirectoryName(sdb.FileName)

                    Try
                        Dim r As Win32.RECT
                        ' GetWindowRect fills r with the WebView window's screen coordinates.
                        Win32.GetWindowRect(wv.Handle, r)
                        ' Width and height come from the edges: Left 100, Top 50, Right 900,
                        ' Bottom 650 give an 800 by 600 rectangle at (100, 50).
                        Dim rect As Drawing.Rectangle = New Drawing.Rectangle(r.Left, r.Top, r.Right - r.Left, r.Bottom - r.Top)

                        Using bmp As New System.Drawing.Bitmap(rect.Width, rect.Height)
                            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                                ' CopyFromScreen copies the screen pixels in that rectangle, so
                                ' anything drawn over the page at that moment is captured too.
                                g.CopyFromScreen(New System.Drawing.Point(rect.Left, rect.Top), System.Drawing.Point.Empty, bmp.Size)

                                ' The nested Using blocks dispose the Graphics first and then the
                                ' Bitmap after the file is written.
                                bmp.Save(strFileName, System.Drawing.Imaging.ImageFormat.Bmp)
                            End Using
                        End Using

                        ' The success message appears only when GetWindowRect, the capture and the
                        ' save all finish without throwing.
                        MsgBox("Saved successfully to " + Chr(34) + strFileName + Chr(34), vbInformation, "Creating a screen-shot of the page")
                    Catch ex As Exception
                        ' Any failure in the capture or the save shows a system-modal error box
                        ' instead of the success message.
                        MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "Exception")
                    End Try
                End If
            End If

            ' This is reached after reports, cancelled dialogs, selection task names and
            ' screenshots, and it returns focus to the owner window.
            Win32.SetForegroundWindow(New Windows.Interop.WindowInteropHelper(m_ownerWindow).Handle)
        End If

    End Sub


End Class
