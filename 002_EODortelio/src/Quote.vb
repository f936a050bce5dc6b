' A Quote holds one captured clip (HTML, text, source, date, domain) and turns it into HTML and
' text blocks with a date/source header. It writes the running totals m_totalHtmlBody and
' m_totalText to a pair of session files and inserts the clip into an OLE DB table.
' SaveQuotesToFiles must run before the Output* methods can write, because the file paths are
' empty until GetOutputFilesPaths fills them. The shared methods reparse quote HTML, make relative
' image and link URLs absolute against a domain, and zero negative left margins in style
' attributes.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Globalization
Imports System.Data.OleDb
Imports System.IO
Imports System.Text

Public Class Quote
    Public m_html As String = ""
    ''' <summary>
    ''' Complete HTML body written between the &lt;html&gt;&lt;body&gt; wrapper by
    ''' OutputQuotesToHtmlFile; this class only reads it.
    ''' </summary>
    Public m_totalHtmlBody As String = ""

    Public m_text As String = ""
    ''' <summary>
    ''' Complete text written by OutputQuotesToTxtFile; this class only reads it.
    ''' </summary>
    Public m_totalText As String = ""

    Public m_domain As String = ""
    Public m_date As DateTime = Nothing
    Public m_source As String = ""
    ''' <summary>
    ''' Number placed in the session file names; GetOutputFilesPaths raises it until the name is
    ''' free.
    ''' </summary>
    Public m_currentSessionNumber As Long = 1
    ''' <summary>
    ''' Taken from the global nickname when the Quote is created, so a later change to the global
    ''' does not affect existing quotes.
    ''' </summary>
    Public m_nickName As String = g_sNickName

    Public m_isMagicCopyMode As Boolean = False
    Public m_isVisibleMode As Boolean = False


    Private m_firstSave As Boolean = True
    Private m_htmlFilePath As String = ""
    Private m_textFilePath As String = ""
    Private m_outputFilesDate As Date 'The same as m_date but it is used to know that the output files paths have already been generated 

    Public ReadOnly Property HtmlFilePath As String
        Get
            Return m_htmlFilePath
        End Get
    End Property

    Public Function GetHTMLQuote() As String
        Dim s As String = ""
        ' 12-hour time with AM/PM in the invariant culture, unlike DateTimeToStr, which gives
        ' 24-hour time for the database.
        s &= "Date: <b>" & m_date.ToString("yyyy-MM-dd hh:mm:ss tt", CultureInfo.InvariantCulture) & "</b>"
        s &= "<br>"
        s &= "Source:<b> <A href=" & """" & m_source & """" & " target=_blank>" & m_source & "</A></b>"
        s &= "<br><br>"
        s &= "<small><i>Start of quote</i></small><br><br><p>"
        ' m_html is inserted as is inside the quote div, so it must already be HTML; for text and
        ' file captures it comes from ReplaceSpecialSymbols or <BR> joins.
        s &= "<div class=""quote"">" & m_html & "</div>"
        s &= "<br><small><i>End of quote</i></small><br> "
        s &= "-------------------------------------------------"
        s &= "<br><br>"
        Return s
    End Function

    Public Function GetTextQuote() As String
        Dim s As String = ""
        s &= "Date: " & m_date.ToString("yyyy-MM-dd hh:mm:ss tt", CultureInfo.InvariantCulture) & vbCrLf
        s &= "Source: " & m_source & vbCrLf
        s &= vbCrLf + "Start of quote" + vbCrLf + vbCrLf
        s &= m_text & vbCrLf & vbCrLf
        s &= "End of quote" + vbCrLf + vbCrLf
        s &= "-------------------------------------------------" + vbCrLf + vbCrLf
        Return s
    End Function

    ''' <summary>
    ''' For a document whose first node is "html", the body is taken as the second child of that
    ''' node; any other document is returned whole.
    ''' </summary>
    Public Shared Function GetHTMLBody(ByVal doc As XmlDocument) As String
        Dim s As String = ""
        Dim node As XmlNode = doc.FirstChild 'HTML
        If node.Name.ToLower = "html" Then
            Dim bodyNode As XmlNode = node.FirstChild.NextSibling 'BODY
            ' Leading whitespace nodes are removed so the returned body does not begin with blank
            ' text.
            While (bodyNode.FirstChild.Name.ToLower = "#whitespace")
                bodyNode.RemoveChild(bodyNode.FirstChild)
            End While

            s = node.FirstChild.NextSibling.InnerXml
        Else
            s = doc.InnerXml
        End If
        Return s
    End Function

    ''' <summary>
    ''' Builds "&lt;quotes folder&gt;\GALNENEX Session N. (c) &lt;nick&gt;, yyyy-MM-dd" and tries N
    ''' = 1, 2, ... until no .txt file has that name. For example, if sessions 1 and 2 already exist
    ''' for this nickname and date, N becomes 3. The .html file uses the same stem.
    ''' </summary>
    Public Sub GetOutputFilesPaths()
        m_outputFilesDate = DateTime.Now
        Dim path As String = ""
        m_currentSessionNumber = 0
        Do
            m_currentSessionNumber += 1
            path = g_s_Folder_Quotes
            path &= "\GALNENEX Session "
            path &= m_currentSessionNumber & ". (c) "

            path &= m_nickName & ", " & DateToStr(m_date)
            m_textFilePath = path & ".txt"
        Loop While (File.Exists(m_textFilePath))
        ' Records the date the paths were built for, so SaveQuotesToFiles can tell when the day
        ' has changed.
        m_outputFilesDate = m_date
        m_htmlFilePath = path & ".html"
    End Sub

    Public Sub OutputQuotesToHtmlFile()
        ' File.Create overwrites any existing file, so each call rewrites the whole file from the
        ' totals.
        Dim stream As FileStream = File.Create(m_htmlFilePath)
        If Not (stream Is Nothing) Then
            WriteStringToFile(stream, "<html><head/><body>")
            WriteStringToFile(stream, m_totalHtmlBody)
            WriteStringToFile(stream, "</body></html>")
            stream.Close()
        End If
    End Sub

    Public Sub OutputQuotesToTxtFile()
        Dim stream As FileStream = File.Create(m_textFilePath)
        If Not (stream Is Nothing) Then
            ' Each LF becomes CR LF before writing.
            Dim s As String = m_totalText.Replace(vbLf, vbNewLine)
            WriteStringToFile(stream, s)
            stream.Close()
        End If
    End Sub

    ''' <summary>
    ''' The first call picks new file paths. Later calls keep them unless the day of m_date differs
    ''' from the day they were built for. In magic-copy mode with the display option set, the paths
    ''' are never rebuilt. Both files are then rewritten.
    ''' </summary>
    Public Sub SaveQuotesToFiles(ByVal useTheSameFiles As Boolean)
        If m_firstSave Then
            GetOutputFilesPaths()
            m_firstSave = False
        Else
            Dim bMagicCopyInSingleSession As Boolean = False
            If m_isMagicCopyMode And OptionsForQuotesInsertionWindow.g_bo_chkDisplayFileWithQuotes Then
                bMagicCopyInSingleSession = True
            End If
            If Not (bMagicCopyInSingleSession) Then
                If DateToStr(m_date) <> DateToStr(m_outputFilesDate) Then
                    GetOutputFilesPaths()
                End If
            End If
        End If

        OutputQuotesToTxtFile()
        OutputQuotesToHtmlFile()
    End Sub

    Private Sub WriteStringToFile(ByVal stream As FileStream, ByVal s As String)
        ' GetBytes returns no byte-order mark whatever the constructor flag, so the files are
        ' written as plain UTF-8 bytes.
        Dim bytes As Byte() = New UTF8Encoding(True).GetBytes(s)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    Public Function DateToStr(ByVal date1 As DateTime) As String
        Return date1.ToString("yyyy-MM-dd")
    End Function

    Public Function DateTimeToStr() As String
        Return m_date.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Inserts one row per call, then clears m_text and m_html whether the insert worked or not.
    ''' Errors are shown in a message box, and the connection is disposed in every case.
    ''' </summary>
    Public Sub SaveQuoteToDB()
        Dim con As New OleDbConnection
        Try
            Dim cmd As New OleDbCommand

            con = New OleDbConnection(g_con_quotes_string)
            con.Open()

            Dim s_Source As String = m_source
            Dim s_Text As String = m_text
            Dim s_Html As String = m_html
            ' Empty source, text or HTML is stored as a single space, so no empty string is
            ' inserted.
            If s_Source = "" Then
                s_Source = " "
            End If
            If s_Text = "" Then
                s_Text = " "
            End If
            If s_Html = "" Then
                s_Html = " "
            End If

            ' OLE DB matches ? placeholders by position, so the four parameters must be added in
            ' column order; their names are not used for binding.
            cmd.CommandText = "INSERT INTO Quote (Dat,Source,Quote,HtmlText) VALUES (?,?,?,?);"
            cmd.Parameters.AddWithValue("@Dat", DateTimeToStr())
            cmd.Parameters.AddWithValue("@Source", s_Source)
            cmd.Parameters.AddWithValue("@Quote", s_Text)
            cmd.Parameters.AddWithValue("@HtmlText", s_Html)

            cmd.Connection = con
            cmd.ExecuteNonQuery()
            con.Close()

        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.ToString, App.Name, System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error)
        Finally
            con.Dispose()
        End Try
        m_text = ""
        m_html = ""
    End Sub

    ''' <summary>
    ''' Reparses html, rewrites URLs and styles in the tree, and replaces html with the body markup
    ''' with leading whitespace removed.
    ''' </summary>
    Public Shared Sub ChangeImagesPathsFromRelativeToAbsolute(ByRef html As String, ByVal domain As String)
        Dim isLastImage As Boolean = True
        Dim iImageIndex As Integer = 0
        Dim doc As XmlDocument = Sgml.HtmlDoc.GetDoc(html)
        ChangeNodeUrlsToAbsolute(doc.FirstChild, domain)
        html = LTrim(GetHTMLBody(doc))
    End Sub

    ''' <summary>
    ''' Visits _node and each following sibling, and recurses into the children first, so every node
    ''' in the subtree is checked.
    ''' </summary>
    Public Shared Sub ChangeNodeUrlsToAbsolute(ByVal _node As XmlNode, ByVal domain As String)
        Dim node1 As XmlNode = _node
        While Not (node1 Is Nothing)
            If node1.Name.ToLower = "img" Then
                CheckImgElement(node1, domain)
            ElseIf node1.Name.ToLower = "a" Then
                CheckAElement(node1, domain)
            End If

            If Not (node1.Attributes Is Nothing) Then
                CheckStyleAttribute(node1)
            End If

            If node1.HasChildNodes Then
                ChangeNodeUrlsToAbsolute(node1.FirstChild, domain)
            End If
            node1 = node1.NextSibling
        End While
    End Sub


    Public Shared Sub CheckAElement(ByVal node As XmlNode, ByVal domain As String)
        Dim ret As Boolean = False
        Dim relAttr As XmlAttribute = node.Attributes("rel")
        If Not (relAttr Is Nothing) Then
            If relAttr.Value = "lightbox" Then
                Dim hrefAttr As XmlAttribute = node.Attributes("href")
                If Not (hrefAttr Is Nothing) Then
                    hrefAttr.Value = ImagePathToAbsolute(hrefAttr.Value, domain)
                End If
            End If
        End If
        Dim attr As XmlAttribute = node.Attributes("href")
        If Not (attr Is Nothing) Then
            Dim s As String = attr.Value
            If (s.Length > 1) Then
                ' One-character hrefs such as "/" are left unchanged because of the length test.
                If (((s.ToLower)(0) = "/"c) And (s.ToLower)(1) <> "/"c) Then
                    attr.Value = "https://" & domain & attr.Value
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rewrites the first attribute whose lowercased name is "src" and stops.
    ''' </summary>
    Public Shared Sub CheckImgElement(ByVal node As XmlNode, ByVal domain As String)
        Dim ret As Boolean = False

        For Each xMLattribute As XmlAttribute In node.Attributes
            If xMLattribute.Name.ToLower = "src" Then
                ret = True

                xMLattribute.Value = ImagePathToAbsolute(xMLattribute.Value, domain)

            End If
            If (ret) Then
                Exit For
            End If
        Next
    End Sub

    Public Shared Function ImagePathToAbsolute(ByVal path As String, ByVal domain As String) As String
        Dim s As String = ""
        Dim path2 As String = path
        Dim bFirstCharIsSlash As Boolean = True
        If Not (path2.StartsWith("http")) Then
            If path2.StartsWith("//") Then
                If domain.EndsWith("wikipedia.org") Then
                    path = "https:" & path
                Else
                    bFirstCharIsSlash = False
                End If
            Else
                If Not (path.StartsWith("data:image")) Then
                    bFirstCharIsSlash = True
                    s = "http://" & domain
                    While (path.StartsWith("../"))
                        path = path.Substring(3)
                    End While
                    ' A slash is added only when the remaining path does not already start with
                    ' one.
                    If (path.Length > 0) Then
                        If (path(0) <> "/"c) Then
                            s &= "/"
                        End If
                        path = s & path
                    End If
                End If
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Runs both style rewrites on the node's style attribute, if it has one.
    ''' </summary>
    Public Shared Sub CheckStyleAttribute(ByVal node As XmlNode)
        Dim attr As XmlAttribute = node.Attributes("style")
        If Not (attr Is Nothing) Then
            CheckMarginLeftValue(attr)
            CheckWidthValue(attr)
        End If
    End Sub

    ''' <summary>
    ''' Finds the first "margin-left" in the lowercased style and skips spaces, an optional colon
    ''' and more spaces. If the value starts with '-', the minus sign and the digits after it become
    ''' "0". For example, "margin-left: -20px" becomes "margin-left: 0px". The attribute is
    ''' rewritten, in lowercase, only when this replacement happens.
    ''' </summary>
    Public Shared Sub CheckMarginLeftValue(ByVal attr As XmlAttribute)
        Dim value_ As String = attr.Value.ToLower()
        Dim sToSearch As String = "margin-left"
        If value_.Contains(sToSearch) Then
            For i = 0 To value_.Length - sToSearch.Length
                If (value_.Substring(i, sToSearch.Length) = sToSearch) Then
                    i += sToSearch.Length
                    While (i < value_.Length And value_(i) = " "c)
                        i += 1
                    End While
                    If (value_(i) = ":"c) Then
                        i += 1
                    End If
                    While (i < value_.Length And value_(i) = " "c)
                        i += 1
                    End While
                    If (value_(i) = "-"c) Then
                        Dim j As Integer = i + 1
                        While (j < value_.Length And _
                               value_(j) >= "0"c And value_(j) <= "9"c)
                            j += 1
                        End While
                        value_ = value_.Substring(0, i) & "0" & value_.Substring(j)
                        attr.Value = value_
                    End If
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Works on the lowercased style; when the scanned position matches "width" it measures the
    ''' value after it and writes the lowercased style back.
    ''' </summary>
    Public Shared Sub CheckWidthValue(ByVal attr As XmlAttribute)
        Dim value_ As String = attr.Value.ToLower()
        Dim sToSearch As String = "width"
        If value_.Contains(sToSearch) Then
            For i = 0 To value_.Length - sToSearch.Length
                If (value_.Substring(i, sToSearch.Length) = sToSearch) Then
                    i += sToSearch.Length
                    While (i < value_.Length And value_(i) = " "c)
                        i += 1
                    End While
                    If (value_(i) = ":"c) Then
                        i += 1
                    End If
                    ' The value runs from just after the colon to the next ';' or the end. For
                    ' example, "width: 50%;" gives " 50%".
                    Dim j As Integer = i + 1
                    While (j < value_.Length)
                        If (value_(j) = ";"c) Then
                            Exit While 'break while
                        Else
                            j += 1
                        End If
                    End While
                    Dim w = value_.Substring(i, j - i)
                    attr.Value = value_
                End If
                Exit For
            Next
        End If
    End Sub


End Class
