' Copies the current browser selection through the clipboard and hands it to an export object, and
' provides the background conversion and saving work that export objects build on. ExportManager
' pauses the window's magic-copy timer, saves any HTML already on the clipboard, runs a browser
' command, waits a second on a low-priority thread, then reads the clipboard HTML back on the UI
' dispatcher. It fills the export object's m_html and m_text, calls its Export, restores the saved
' clipboard HTML and resumes the timer. ExportBase runs PDF, Word, RTF, HTML and text conversions
' in a BackgroundWorker and passes the outcome to the overridable HandleSavingAndExporting.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Threading
Imports System.Windows.Threading
Imports System.IO
Imports System.ComponentModel
Imports EO.WebBrowser.DOM
Imports EO
Imports EO.WebBrowser
Imports System.Windows.Forms
Imports System.Xml
Imports EO.Pdf
Imports System.Windows.Media.Effects

Public Class ExportManager
    Dim m_ownerWindow As System.Windows.Window = Nothing
    Dim m_webControl As EO.Dortelio.WebControlEx
    Dim m_dispatcher As System.Windows.Threading.Dispatcher
    ''' <summary>
    ''' These keep their values between exports, so if the clipboard yields no parsable HTML, the
    ''' selection from the previous export is sent again.
    ''' </summary>
    Dim m_html As String = ""
    Dim m_text As String = ""

    Public Sub New(ByRef ownerWindow As System.Windows.Window, webControl As EO.Dortelio.WebControlEx)
        m_ownerWindow = ownerWindow
        m_webControl = webControl
        m_dispatcher = ownerWindow.Dispatcher
    End Sub

    ''' <summary>
    ''' These are filled by SavePreviousClipboardText and read by RestorePreviousClipboardText, so
    ''' each save must be followed by its matching restore.
    ''' </summary>
    Dim containedText As Boolean = False
    Dim previousText As String = ""

    Private Sub SavePreviousClipboardText()
        containedText = System.Windows.Clipboard.ContainsText(System.Windows.TextDataFormat.Html)
        previousText = ""

        If containedText Then
            previousText = System.Windows.Clipboard.GetText(System.Windows.TextDataFormat.Html)
        End If
    End Sub

    ''' <summary>
    ''' Puts the clipboard back only if it held HTML text before the export; otherwise the copied
    ''' selection stays on the clipboard. Any failure to set the clipboard is ignored.
    ''' </summary>
    Private Sub RestorePreviousClipboardText()
        If containedText Then
            Try
                System.Windows.Clipboard.SetData(System.Windows.DataFormats.Html, previousText)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Gets a selection script from QuotationLogic (True asks for HTML, False for text), runs it in
    ''' the page and returns its result as a string.
    ''' </summary>
    Protected Function GetValidHtmlFromWebView(ByVal webView As EO.WebBrowser.WebView)
        Dim strTempStorageForHtml As String

        strTempStorageForHtml = QuotationLogic.GetHTML_Or_Text_Selection(True)

        Dim ob As Object
        ob = webView.EvalScript(strTempStorageForHtml)
        Dim strHtml As String
        strHtml = ob.ToString()

        Return strHtml
    End Function

    Function GetValidTextFromWebView(ByVal webView As EO.WebBrowser.WebView)
        Dim strTempStorageForText As String

        strTempStorageForText = QuotationLogic.GetHTML_Or_Text_Selection(False)

        Dim ob As Object
        ob = webView.EvalScript(strTempStorageForText)
        Dim strText As String
        strText = ob.ToString()


        Return strText
    End Function

    ''' <summary>
    ''' The clipboard is saved before ExecCommand, so the restore later brings back what was there
    ''' before this command changed it.
    ''' </summary>
    Public Sub Export(ByVal webView As EO.WebBrowser.WebView, ByVal selObj As ExportBase)
        selObj.m_magicCopyWasEnabled = selObj.MyWindow.IsMagicCopyEnabled()
        If selObj.m_magicCopyWasEnabled Then
            selObj.MyWindow.TemporarilyStopMagicCopyTimer()
        End If

        SavePreviousClipboardText()

        webView.ExecCommand(113)

        ' The clipboard is read on a separate thread so the one-second wait does not block the UI
        ' thread.
        Dim objThread_HandleCopy As Thread = New Thread(AddressOf ExportThread)
        objThread_HandleCopy.Priority = ThreadPriority.Lowest
        objThread_HandleCopy.Start(selObj)
    End Sub

    Private Sub Export(ByVal param As ExportBase)
        ' Normalizes line endings to CRLF: "a\r\nb\nc" first becomes "a\nb\nc", then
        ' "a\r\nb\r\nc". Replacing in one step would turn an existing CRLF into "\r\r\n".
        m_text = m_text.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)

        param.m_html = m_html
        param.m_text = m_text
        param.Export()
    End Sub

    Private Sub ExportThread(ByVal param As ExportBase)
        Thread.Sleep(1000)

        ' WPF clipboard calls need the STA UI thread, so the read is queued on the window's
        ' dispatcher at SystemIdle priority and runs once other UI work is done.
        m_dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.SystemIdle, CType(AddressOf ExportThread2, ParameterizedThreadStart), param)
    End Sub

    Private Sub ExportThread2(ByVal param As ExportBase)
        Dim newXmlElement As XmlNode = Nothing

        If System.Windows.Clipboard.ContainsText(System.Windows.TextDataFormat.Html) Then
            Dim strHtmlInClipboard As String = System.Windows.Clipboard.GetText(System.Windows.TextDataFormat.Html)
            newXmlElement = QuotationLogic.GetXMLNodeFromClipboardHTMLText(strHtmlInClipboard)
        End If

        If Not newXmlElement Is Nothing Then
            m_html = newXmlElement.InnerXml
            m_text = newXmlElement.InnerText
        End If

        Export(param)
        ' The restore and the timer resume come after param.Export, so the export runs while the
        ' copied HTML is still on the clipboard.
        RestorePreviousClipboardText()
        If param.m_magicCopyWasEnabled Then param.MyWindow.ResumeMagicCopyTimer()
    End Sub
End Class

Public Class ExportBase
    Protected WithEvents sebw As System.ComponentModel.BackgroundWorker
    Protected m_ownerWindow As System.Windows.Window = Nothing
    Protected WithEvents ItsTimer As New System.Windows.Threading.DispatcherTimer

    Protected m_SavingOrConversionResult As Object
    Protected m_dispatcher As System.Windows.Threading.Dispatcher
    Protected m_webView As EO.WebBrowser.WebView
    Protected sw As StatusWindow
    ''' <summary>
    ''' A VB bound of 2 gives three slots, indices 0 to 2, matching the task name and two arguments
    ''' read from e.Argument in sebw_DoWork.
    ''' </summary>
    Protected args(2) As Object
    Protected strFileName As String
    Protected strCurrentLocation1, strCurrentLocation2 As String
    Protected strCurrentWebViewHTML As String
    Protected strCurrentWebViewText As String
    Protected GoToCheckResultOfSavingAsPDF, GoToCheckResultOfSavingAsMSWordDocument, GoToCheckResultOfExportingToRTF, GoToCheckResultOfExportingToHTML, GoToCheckResultOfExportingToTXT As Boolean
    Protected intSecondsLeftForExportingPageToTXT As Integer
    Private m_myWindow As IMyWindow = Nothing
    Public ReadOnly Property MyWindow As IMyWindow
        Get
            Return m_myWindow
        End Get
    End Property

    Public Sub New(ByVal ownerWindow As System.Windows.Window, ByVal myWindow As IMyWindow)
        m_ownerWindow = ownerWindow
        m_myWindow = myWindow
    End Sub


    Public m_html As String = ""
    Public m_text As String = ""
    Public m_magicCopyWasEnabled As Boolean = False

    Public Overridable Sub Export()

    End Sub

    ''' <summary>
    ''' Called with Nothing and an empty task when the worker finishes or the user cancels after a
    ''' timeout. Subclasses read m_SavingOrConversionResult there: True, or a string that starts
    ''' with "Error:" or "ConvertFile returned".
    ''' </summary>
    Public Overridable Sub HandleSavingAndExporting(ByRef wv As EO.WebBrowser.WebView, ByVal strTask As String, Optional ByVal ClearStaticVariables As Boolean = False)

    End Sub


    Private Function ConvertHtmlFileToDocOrRTF(ByVal theHTMLToRtf As SautinSoft.HtmlToRtf, ByVal inputURL As String, ByVal outputFileName As String, ByVal outputFormat As SautinSoft.HtmlToRtf.eOutputFormat) As Integer
        Dim theURLAsString As String = inputURL
        Dim theSubstring As String = "file:///"

        theHTMLToRtf.OutputFormat = outputFormat

        If theURLAsString.StartsWith(theSubstring) Then
            Dim cutOffLocation As Integer = theSubstring.Length
            theURLAsString = theURLAsString.Substring(cutOffLocation)

            theURLAsString = System.Uri.UnescapeDataString(theURLAsString)

            Return theHTMLToRtf.ConvertFile(theURLAsString, outputFileName)
        End If

        Return theHTMLToRtf.ConvertFile(inputURL, outputFileName)
    End Function

    ''' <summary>
    ''' e.Argument(1) holds the HTML string and e.Argument(2) the output path. A non-empty converted
    ''' string counts as success. An exception returns "Error:" and its message.
    ''' </summary>
    Private Sub ConvertHtmlSelectionToDocOrRTF(ByVal e As System.ComponentModel.DoWorkEventArgs, ByVal outputFormat As SautinSoft.HtmlToRtf.eOutputFormat)
        Dim h As SautinSoft.HtmlToRtf = New SautinSoft.HtmlToRtf

        h.Serial = "YOUR-SERIAL-NUMBER"

        Dim retVal As String = ""
        Try
            h.OutputFormat = outputFormat
            retVal = h.ConvertString(CStr(e.Argument(1)))
            IO.File.WriteAllText(CStr(e.Argument(2)), retVal)
        Catch ex As Exception
            e.Result = "Error: " + ex.Message
            Return
        End Try

        If retVal <> "" Then
            e.Result = True
            Return
        End If

        e.Result = "ConvertFile returned " + CStr(False)
    End Sub

    Public Function GetDispatcher() As System.Windows.Threading.Dispatcher
        Return m_dispatcher
    End Function

    Private Sub ItsTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ItsTimer.Tick
        ' Each tick lowers the counter by one. At zero the user is asked whether to cancel, and
        ' the counter is reset to 10 whatever the answer, so after "No" the question comes back
        ' ten ticks later.
        intSecondsLeftForExportingPageToTXT = (intSecondsLeftForExportingPageToTXT - 1)

        If (intSecondsLeftForExportingPageToTXT = 0) Then
            Dim dr As System.Windows.MessageBoxResult = System.Windows.MessageBox.Show(m_ownerWindow, "The saving or exporting operation is taking too much time. Cancel it?", "Warning", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question)

            If (dr = System.Windows.MessageBoxResult.Yes) Then
                ItsTimer.IsEnabled = False
                m_SavingOrConversionResult = "Error: timeout. WebView.GetText didn't return in a reasonable time. Try to refresh the current page or restart your browser."
                ' Once the timer is off and the error is set, this ends the operation the same way
                ' a completed worker does.
                HandleSavingAndExporting(Nothing, "")
            End If

            intSecondsLeftForExportingPageToTXT = 10
        End If
    End Sub

    Private Sub sebw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles sebw.RunWorkerCompleted
        Me.m_SavingOrConversionResult = e.Result

        HandleSavingAndExporting(Nothing, "")
    End Sub

    ''' <summary>
    ''' e.Argument(0) chooses the task. The meaning of indices 1 and 2 depends on the task: most
    ''' take the source first and the output file second, but the page HTML and page TXT exports
    ''' take the output file first. Branches that succeed and do not return early fall through to
    ''' e.Result = True.
    ''' </summary>
    Private Sub sebw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles sebw.DoWork
        If e.Argument(0) = "SavePageAsPDFDocument" Then
            Dim converter As New EO.Pdf.HtmlToPdf()
            Try
                converter.ConvertUrl(e.Argument(1), e.Argument(2))
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

        ElseIf e.Argument(0) = "SavePageAsMSWordDocument" Then
            Dim retVal As Integer
            Dim h As SautinSoft.HtmlToRtf = New SautinSoft.HtmlToRtf

            h.Serial = "YOUR-SERIAL-NUMBER"

            Try
                retVal = ConvertHtmlFileToDocOrRTF(h, e.Argument(1), e.Argument(2), SautinSoft.HtmlToRtf.eOutputFormat.Docx)
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

            If retVal = 0 Then
                e.Result = True
                Return
            End If

            e.Result = "ConvertFile returned " + CStr(False)
            Return

        ElseIf e.Argument(0) = "ExportPageToRTF" Then
            Dim retVal As Integer
            Dim h As SautinSoft.HtmlToRtf = New SautinSoft.HtmlToRtf

            h.Serial = "YOUR-SERIAL-NUMBER"

            Try
                ' Passes the format as the enum value 0 rather than a named member.
                retVal = ConvertHtmlFileToDocOrRTF(h, e.Argument(1), e.Argument(2), 0)
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

            If retVal = 0 Then
                e.Result = True
                Return
            End If

            e.Result = "ConvertFile returned " + CStr(False)
            Return


        ElseIf e.Argument(0) = "ExportPageToHTML" Then
            Try
                Dim ex As Exception = Nothing
                ' GetUrlSource reports failure through ex instead of throwing, so ex is checked
                ' before the file is written.
                Dim strSource As String = GetUrlSource(e.Argument(2), ex)
                If ex IsNot Nothing Then
                    e.Result = "Error: " + ex.Message
                    Return
                End If
                IO.File.WriteAllText(e.Argument(1), strSource)
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

        ElseIf e.Argument(0) = "ExportPageToTXT" Then
            Try
                ' e.Argument(2) is late-bound here and must expose GetText. Its LF line breaks are
                ' widened to CRLF before writing.
                Dim strHelp As String = e.Argument(2).GetText().Replace(ControlChars.Lf, vbCrLf)

                File.WriteAllText(CStr(e.Argument(1)), strHelp)
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

            ' The timeout timer is switched off here only after the text has been written, so the
            ' timeout prompt can still fire while GetText is running.
            ItsTimer.IsEnabled = False

        ElseIf (e.Argument(0) = "SaveSelectionAsPDFDocument") Then
            Dim converter As New EO.Pdf.HtmlToPdf()
            Try
                converter.ConvertHtml(e.Argument(1), e.Argument(2))
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

        ElseIf (e.Argument(0) = "SaveSelectionAsMSWordDocument") Then
            ConvertHtmlSelectionToDocOrRTF(e, SautinSoft.HtmlToRtf.eOutputFormat.Docx)

        ElseIf e.Argument(0) = "ExportSelectionToRTF" Then
            ConvertHtmlSelectionToDocOrRTF(e, SautinSoft.HtmlToRtf.eOutputFormat.Rtf)

        ElseIf (e.Argument(0) = "ExportSelectionToHTML" Or e.Argument(0) = "ExportSelectionToTXT") Then
            Try
                File.WriteAllText(CStr(e.Argument(1)), CStr(e.Argument(2)))
                ItsTimer.IsEnabled = False
            Catch ex As Exception
                e.Result = "Error: " + ex.Message
                Return
            End Try

        Else
            ' An unknown task name leaves e.Result unset, so RunWorkerCompleted passes Nothing as
            ' the result.
            Return

        End If

        e.Result = True
    End Sub

End Class
