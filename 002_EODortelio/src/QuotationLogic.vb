' Captures the current clipboard contents as a Quote, and builds JavaScript that reads the
' selection out of a page. MagicCopy creates the Quote and tries the clipboard formats in a fixed
' order: HTML, then plain text, then image, then file list. It hands the Quote to the matching
' MagicCopy* routine, which fills m_html and usually m_text. Three shared fields remember the last
' content each routine accepted, so a call made while the clipboard is unchanged returns False.
' MagicCopy then fills in the domain and source.
Imports System.Xml
Imports Microsoft.VisualBasic

Public Class QuotationLogic
    ''' <summary>
    ''' Last raw HTML clipboard string that MagicCopyHtml took; an identical string is rejected
    ''' before any parsing.
    ''' </summary>
    Private Shared m_prevHTMLQuote As String = ""
    ''' <summary>
    ''' Width and height of the last image MagicCopyImage accepted; only these two numbers are
    ''' compared, not the pixels.
    ''' </summary>
    Private Shared m_prevImageSize As New System.Windows.Size(0, 0)
    ''' <summary>
    ''' Shared by MagicCopyText, which stores trimmed text here, and MagicCopyFileDropList, which
    ''' stores the CR-joined paths, so each checks against whichever of the two ran last.
    ''' </summary>
    Private Shared m_prevTextQuote As String = ""

    ''' <summary>
    ''' Returns the title text of the window that has the foreground; MagicCopy uses it as the
    ''' source when the clipboard gave none.
    ''' </summary>
    Public Shared Function GetSource() As String
        Dim s As String = ""
        Dim hwnd As Long = Win32API.GetForegroundWindow()
        ' The extra character leaves room for the terminating null that GetWindowText counts in
        ' its buffer size.
        Dim length As Integer = Win32API.GetWindowTextLength(CType(hwnd, IntPtr)) + 1
        Dim sb As New System.Text.StringBuilder(length)

        Win32API.GetWindowText(CType(hwnd, IntPtr), sb, length)
        s = sb.ToString()

        Return s
    End Function

    ''' <summary>
    ''' Parses clipboard HTML and walks from the second child of the root to the first "html"
    ''' sibling, then to its first "body" child, and returns that node.
    ''' </summary>
    Public Shared Function GetXMLNodeFromClipboardHTMLText(ByVal s As String) As XmlNode
        Dim doc As XmlDocument = Sgml.HtmlDoc.GetDoc(s)
        Dim node As XmlNode = doc.FirstChild 'HTML
        Dim tmp As String = node.ChildNodes(1).FirstChild.Value
        Dim sourceUrlText As String = "SourceURL:"

        node = node.ChildNodes(1).FirstChild 'HEAD
        While node.Name.ToLower <> "html"
            node = node.NextSibling
        End While
        node = node.FirstChild 'BODY
        While node.Name.ToLower <> "body"
            node = node.NextSibling
        End While
        Return node
    End Function

    ''' <summary>
    ''' Returns False without touching the caller's quote fields further when no format yields new
    ''' content; otherwise the new Quote is passed back through srcQuote.
    ''' </summary>
    Public Shared Function MagicCopy(ByVal webView As EO.WebBrowser.WebView, ByRef srcQuote As Quote, ByVal source As String) As Boolean
        Dim found As Boolean = False
        srcQuote = New Quote
        srcQuote.m_domain = ""
        srcQuote.m_source = source
        srcQuote.m_date = DateTime.Now
        srcQuote.m_html = ""
        srcQuote.m_isMagicCopyMode = True

        ' The order matters: HTML clipboard data usually comes with plain text too, so checking
        ' HTML first keeps the richer form.
        If (System.Windows.Clipboard.ContainsText(System.Windows.TextDataFormat.Html)) Then
            found = MagicCopyHtml(srcQuote)
        ElseIf (System.Windows.Clipboard.ContainsText()) Then
            found = MagicCopyText(srcQuote)
        ElseIf (System.Windows.Clipboard.ContainsImage()) Then
            found = MagicCopyImage(webView, srcQuote)
        ElseIf (System.Windows.Clipboard.ContainsFileDropList) Then
            found = MagicCopyFileDropList(webView, srcQuote)
        End If
        If Not (found) Then
            Return False
        End If

        ' The domain is only marked "Unknown" here; it keeps its empty start value when the
        ' browser view has focus.
        If (Not (webView.HasFocus)) Then
            srcQuote.m_domain = "Unknown"
        End If
        ' An empty source means the HTML held no SourceURL line, or the content came from text,
        ' image or file capture, which never set one.
        If (srcQuote.m_source = "") Then
            srcQuote.m_source = GetSource()
        End If
        ' A window title starting with "Multi-Zoom" is replaced by the address loaded in the web
        ' view.
        If (srcQuote.m_source.StartsWith("Multi-Zoom")) Then
            srcQuote.m_source = webView.Url
        End If

        Return True
    End Function

    Public Shared Function MagicCopyHtml(ByRef srcQuote As Quote) As Boolean
        Dim s As String = System.Windows.Clipboard.GetText(System.Windows.TextDataFormat.Html)
        ' The stored string is updated before parsing, so a clip that later fails to parse is
        ' still treated as seen on the next call.
        If (s = m_prevHTMLQuote) Then
            Return False
        End If

        m_prevHTMLQuote = s
        Dim doc As XmlDocument = Sgml.HtmlDoc.GetDoc(s)
        Dim node As XmlNode = doc.FirstChild 'HTML
        ' The parsed root needs a second child that has a child of its own; the SourceURL text is
        ' read from that child.
        If (node Is Nothing) OrElse (node.ChildNodes(1) Is Nothing) OrElse (node.ChildNodes(1).FirstChild Is Nothing) Then
            Return False
        End If

        Dim tmp As String = If(node.ChildNodes(1).FirstChild.Value, "")
        Dim sourceUrlText As String = "SourceURL:"

        srcQuote.m_source = ""
        For i = 0 To tmp.Length - sourceUrlText.Length
            If (tmp.Substring(i, sourceUrlText.Length) = sourceUrlText) Then
                For j = i + sourceUrlText.Length To tmp.Length - 1
                    If (tmp(j) <> "<"c) And _
                    (tmp(j) <> " "c) And _
                    (tmp(j) <> vbCr) Then
                        srcQuote.m_source &= tmp(j)
                    Else
                        Exit For
                    End If
                Next
            End If
        Next

        ' From that first child, the code moves to the first sibling named "html" and then to its
        ' first child named "body"; it returns False if either is missing.
        node = node.ChildNodes(1).FirstChild 'HEAD

        While node IsNot Nothing AndAlso node.Name.ToLower <> "html"
            node = node.NextSibling
        End While
        If (node Is Nothing) Then
            Return False
        End If
        node = node.FirstChild 'BODY
        While node IsNot Nothing AndAlso node.Name.ToLower <> "body"
            node = node.NextSibling
        End While
        If (node Is Nothing) Then
            Return False
        End If
        'END SOURCE URL AND SOURCE
        srcQuote.m_html = node.InnerXml
        ' InnerText gives the plain text of the body; text that is only whitespace is stored as
        ' empty.
        srcQuote.m_text = node.InnerText
        If (srcQuote.m_text.Trim = "") Then
            srcQuote.m_text = ""
        End If
        If (srcQuote.m_text <> "") Then
            ' The text is known to hold a character that is not whitespace, so removing leading CR
            ' and LF characters always stops before the string runs out.
            While (srcQuote.m_text(0) = vbCr) Or srcQuote.m_text(0) = vbLf
                srcQuote.m_text = srcQuote.m_text.Substring(1)
            End While
        End If


        Return True
    End Function

    ''' <summary>
    ''' Reads the image through the Windows Forms clipboard. A read error shows its message, and a
    ''' missing image shows a warning; both return False.
    ''' </summary>
    Public Shared Function MagicCopyImage(ByVal webView As EO.WebBrowser.WebView, ByRef srcQuote As Quote) As Boolean
        Dim img As System.Drawing.Image = Nothing
        Try
            img = System.Windows.Forms.Clipboard.GetImage
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, App.Name, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        End Try

        If (img Is Nothing) Then
            System.Windows.MessageBox.Show("You attempted to quote a large content. Please check that it was actually successfuly copied", App.Name, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Warning)
            Return False
        End If

        ' An image with the same width and height as the last one is skipped. For example, a
        ' second 800x600 image is dropped even if its pixels differ. The dropped image is
        ' disposed.
        If (Not ((img.Width <> m_prevImageSize.Width) Or (img.Height <> m_prevImageSize.Height))) Then
            img.Dispose()
            Return False
        End If

        ' The image is encoded as PNG and embedded as a base64 data URI, so the quote's HTML
        ' carries the picture itself. m_text is left empty.
        Dim ms As New System.IO.MemoryStream
        img.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        Dim imageBytes As Byte() = ms.ToArray

        Dim base64String As String = Convert.ToBase64String(imageBytes)

        srcQuote.m_html = "<img src=" + """data:image/png;base64," + base64String + """ />"
        m_prevImageSize.Width = img.Width
        m_prevImageSize.Height = img.Height
        img.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Lists the dropped file paths one per line, separated by CR in the text and by &lt;BR&gt; in
    ''' the HTML.
    ''' </summary>
    Public Shared Function MagicCopyFileDropList(ByVal webView As EO.WebBrowser.WebView, ByRef srcQuote As Quote) As Boolean
        Dim files As System.Collections.Specialized.StringCollection = System.Windows.Clipboard.GetFileDropList()

        srcQuote.m_text = ""
        srcQuote.m_html = ""
        For i = 0 To files.Count - 1
            srcQuote.m_text &= files(i) & vbCr
            srcQuote.m_html &= files(i) & "<BR>"
        Next

        ' Two copies of the same file list in a row give the same joined text and are rejected. An
        ' empty list gives empty text, which is accepted unless the previous text was also empty.
        If srcQuote.m_text = m_prevTextQuote Then
            srcQuote.m_text = ""
            srcQuote.m_html = ""

            Return False
        End If
        m_prevTextQuote = srcQuote.m_text
        Return True
    End Function

    Public Shared Function MagicCopyText(ByRef srcQuote As Quote) As Boolean
        Dim s As String = System.Windows.Clipboard.GetText()

        Dim s2 As String = Trim(s)
        ' The check uses the trimmed text, so whitespace-only clips and clips that differ only in
        ' outer whitespace are dropped, but m_text keeps the untrimmed original.
        If (s2 = m_prevTextQuote) Or (s2 = "") Then
            Return False
        End If
        m_prevTextQuote = s2
        srcQuote.m_text = s
        ' Only angle brackets are escaped for the HTML form; ampersands and quotes pass through
        ' unchanged.
        srcQuote.m_html = ReplaceSpecialSymbols(s)
        Return True
    End Function

    Public Shared Function ReplaceSpecialSymbols(ByVal s As String) As String

        s = s.Replace("<", "&lt;")
        s = s.Replace(">", "&gt;")

        Return s
    End Function

    ''' <summary>
    ''' Builds a script whose last statement calls the function, so running it evaluates to the HTML
    ''' of the first selection range, or '' when nothing is selected.
    ''' </summary>
    Public Shared Function GetSelectionHtml() As String
        Dim s As String = "function getHTMLOfSelection () {" & vbCr &
                          "   var range;" & vbCr &
                          "   if (window.getSelection) {" & vbCr &
                          "       var selection = window.getSelection();" & vbCr &
                          "       if (selection.rangeCount > 0) {" & vbCr &
                          "           range = selection.getRangeAt(0);" & vbCr &
                          "           var clonedSelection = range.cloneContents();" & vbCr &
                          "           var div = document.createElement('div');" & vbCr &
                          "           div.appendChild(clonedSelection);" & vbCr &
                          "           return div.innerHTML;" & vbCr &
                          "       }" & vbCr &
                          "       else {" & vbCr &
                          "           return '';" & vbCr &
                          "       }" & vbCr &
                          "   }" & vbCr &
                          "}" & vbCr &
                          "getHTMLOfSelection ();"
        Return s
    End Function

    ''' <summary>
    ''' Same script on one line without CR separators; bGetHTML chooses whether the clone's
    ''' innerHTML or innerText is returned.
    ''' </summary>
    Public Shared Function GetHTML_Or_Text_Selection(ByVal bGetHTML As Boolean) As String
        Dim s As String = "function getHTMLOfSelection () {" &
                          "   var range;" &
                          "   if (window.getSelection) {" &
                          "       var selection = window.getSelection();" &
                          "       if (selection.rangeCount > 0) {" &
                          "           range = selection.getRangeAt(0);" &
                          "           var clonedSelection = range.cloneContents();" &
                          "           var div = document.createElement('div');" &
                          "           div.appendChild(clonedSelection);" &
                          "           return div."
        If bGetHTML Then
            s &= "innerHTML"
        Else
            s &= "innerText"
        End If
        s &= ";" &
             "       }" &
             "       else {" &
             "           return '';" &
             "       }" &
             "   }" &
             "}" &
             "getHTMLOfSelection ();"
        Return s
    End Function

End Class
