' Intercepts EO WebBrowser requests: Match decides which requests the handler takes over, and
' ProcessRequest answers them. A request for EmbeddedPageUrl is served from an HTML resource built
' into the assembly. Image requests are ended without content according to the window-wide and
' per-page image settings. Other matched main-frame requests are downloaded with WebClient and
' copied into the response. Both methods apply the same image rules through m_page, so the caller
' must keep that field on the current page. The remaining methods rewrite HTML text so that images
' load lazily through a script inserted after the body tag.
Imports EO.Wpf
Imports EO.WebBrowser
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions

Public Class SampleHandler
    Inherits EO.WebBrowser.ResourceHandler

    Public Const SampleUrlPrefix As String = "sample://"
    Public Const EmbeddedPageUrl As String = "sample://embedded_page/index.html"

    ''' <summary>
    ''' Current page whose m_useImages overrides the window setting for images; while it is Nothing,
    ''' images are blocked only when the window has images turned off.
    ''' </summary>
    Public m_page As WebPage = Nothing

    Private m_wnd As IMyWindow

    Public Sub New(wnd As IMyWindow)
        MyBase.New(90, 10 * 1024)
        m_wnd = wnd
    End Sub


    Public Overrides Function Match(request As EO.WebBrowser.Request) As Boolean


        Dim boMatchSample As Boolean = False
        ' Any URL under the custom scheme is taken, whatever its resource type; the comparison
        ' ignores case.
        boMatchSample = request.Url.StartsWith(SampleUrlPrefix, StringComparison.OrdinalIgnoreCase)
        If Not boMatchSample Then
            ' For images, a set page value wins. With m_useImages -1 images are always blocked,
            ' with a positive value never, and with 0 the window's IsUseImages decides. For
            ' example, IsUseImages False with m_useImages 1 leaves the image to load normally.
            If request.ResourceType = ResourceType.Image Then
                If m_wnd.IsUseImages Then
                    If m_page Is Nothing Then
                        Return False
                    End If
                    If m_page.m_useImages = -1 Then
                        boMatchSample = True
                    End If
                Else
                    If m_page Is Nothing Then
                        boMatchSample = True
                    Else
                        If m_page.m_useImages <= 0 Then
                            boMatchSample = True
                        End If
                    End If
                End If
            End If
        End If

        Return boMatchSample
    End Function

    Public Overrides Sub ProcessRequest(request As EO.WebBrowser.Request, response As EO.WebBrowser.Response)

        ' Case-insensitive comparison of the whole URL, so only this exact page comes from the
        ' resource.
        If String.Compare(request.Url, EmbeddedPageUrl, True) = 0 Then
            'We generate page from resource.

            response.ContentType = "text/html"

            Dim bufferToRead(1024 - 1) As Byte
            ' The resource is copied in 1024-byte chunks until Read returns 0.
            Using resStr = GetType(SampleHandler).Assembly.GetManifestResourceStream("EO.Dortelio.EmbeddedPage.htm")
                Do
                    Dim nReadBytes As Integer = resStr.Read(bufferToRead, 0, bufferToRead.Length)
                    If nReadBytes <= 0 Then
                        Exit Do
                    End If
                    response.OutputStream.Write(bufferToRead, 0, nReadBytes)
                Loop
            End Using

        Else
            ' These checks mirror Match, so an image the handler took is ended here with no bytes
            ' written, leaving the browser an empty response.
            If request.ResourceType = ResourceType.Image Then
            If m_wnd.IsUseImages Then
                If m_page Is Nothing Then
                    Return
                End If
                If m_page.m_useImages = -1 Then
                    response.End()
                End If
            Else
                If m_page Is Nothing Then
                    response.End()
                Else
                    If m_page.m_useImages <= 0 Then
                        response.End()
                    End If
                End If
            End If
        Else
                ' Matched main-frame requests other than the embedded page are fetched over the
                ' network by ProcessRequestMainFrame.
                If request.ResourceType = ResourceType.MainFrame Then
                    ProcessRequestMainFrame(request, response)
                Else
                    If request.ResourceType = ResourceType.Xhr Then
                        Dim cur As String = ""
                        cur = ""
                    End If
                End If
            End If

        End If
    End Sub

    Public Sub ProcessRequestMainFrame(request As EO.WebBrowser.Request, response As EO.WebBrowser.Response)
        Dim wc As WebClient

        ' The content type is fixed to HTML whatever the server sends, and the request carries the
        ' shared g_userAgent value.
        response.ContentType = "text/html"
        wc = New WebClient()
        With wc.Headers
            .Add("User-Agent", g_userAgent)
            .Add("Accept", "*/*")
        End With

        ' The remote body is streamed into the response in 1024-byte chunks without being buffered
        ' or rewritten.
        Using strm As Stream = wc.OpenRead(request.Url)
            Dim bufferToRead(1024 - 1) As Byte
            Do
                Dim nReadBytes As Integer = strm.Read(bufferToRead, 0, bufferToRead.Length)
                If nReadBytes <= 0 Then
                    Exit Do
                End If
                response.OutputStream.Write(bufferToRead, 0, nReadBytes)
            Loop
        End Using
        wc.Dispose()

    End Sub

    Private Sub InsertScriptToBodyElement(ByRef page As String)
        Dim elementStartIndex As Integer, beforeTag As String, afterTag As String

        ' The search is case-sensitive and finds the first "<body"; a page without it is left
        ' unchanged.
        elementStartIndex = page.IndexOf("<body")
        ' If there no such tag in page.
        If elementStartIndex = -1 Then
            elementStartIndex = 0
        Else
            ' For a bare "<body>" the scripts go just after it; otherwise they go after the first
            ' ">" that closes the attributes. For example, in "<html><body class=x>" the tag
            ' starts at 6 and the next ">" is at 19, so the scripts go at 20.
            If page(elementStartIndex + 5) = ">" Then
                elementStartIndex = elementStartIndex + 6
            Else
                elementStartIndex = page.IndexOf(">", elementStartIndex + 5) + 1
            End If
            beforeTag = page.Substring(0, elementStartIndex)
            afterTag = page.Substring(elementStartIndex)
            ' Rewrite the page.
            page = beforeTag
            ' Loads jQuery and a lazy-load plugin, then calls lazyload on every img with class
            ' lazy once the document is ready.
            Const script As String = _
            "<script src=""https://ajax.googleapis.com/ajax/libs/jquery/1.10.2/jquery.min.js""></script>" _
            + "<script src=""https://www.appelsiini.net/projects/lazyload/jquery.lazyload.js""></script>" _
            + "<script src=""https://www.appelsiini.net/js/demo.js""></script>" _
            + "<script type=""text/javascript"" charset=""utf-8"">" _
            + "$(function() {" _
            + "$(""img.lazy"").lazyload();" _
            + "});" _
            + "</script>"

            page += script
            page += afterTag
        End If
    End Sub

    ''' <summary>
    ''' Rewrites each img tag in place for the lazy-load script: src is renamed to data-original and
    ''' the class lazy is added. For example, &lt;img src="a.png" /&gt; becomes &lt;img
    ''' data-original="a.png" class="lazy" /&gt;. tagStartIndex walks the string and moves forward
    ''' by every insertion's length so it stays on the same character.
    ''' </summary>
    Private Sub AddLazyClassToImages(ByRef page As String)
        Dim tagStartIndex As Integer
        tagStartIndex = 0
        ' loop that process img tags on the page
        Do While Not tagStartIndex = -1
            tagStartIndex = ParseTagImg(page, tagStartIndex)
            ' If upcoming portion of string is tag img.
            If Not tagStartIndex = -1 Then
                ' Process the attributes until the end of the tag.
                Dim hasClass As Boolean = False
                Dim shouldPerform As Boolean = True
                Do While shouldPerform
                    tagStartIndex = SkipSpaces(page, tagStartIndex)
                    If page(tagStartIndex) = "/" Or page(tagStartIndex) = ">" Then
                        shouldPerform = False
                        Exit Do
                    End If
                    Dim wordOrDash As String = ""
                    Dim value As String = ""
                    ' index of the start of current string
                    Dim currentNameStart As Integer = tagStartIndex
                    ' Names are letters and dashes, so an attribute such as data-original is read
                    ' as one name.
                    Do While Char.IsLetter(page(tagStartIndex)) Or page(tagStartIndex) = "-"
                        ' add a character to string
                        wordOrDash += page(tagStartIndex)
                        ' shift to next character
                        tagStartIndex = tagStartIndex + 1
                    Loop
                    ' if the attribute name is src
                    If wordOrDash.ToLower.Equals("src") Then
                        Dim withReplaceStr As String = "data-original"
                        ' replacing string with value
                        page = page.Substring(0, currentNameStart) + withReplaceStr _
                        + page.Substring(tagStartIndex)
                        ' offset pointer
                        tagStartIndex = tagStartIndex - wordOrDash.Length + withReplaceStr.Length
                    End If
                    tagStartIndex = SkipSpaces(page, tagStartIndex)
                    If page(tagStartIndex) = "=" Then
                        tagStartIndex = tagStartIndex + 1
                    End If
                    tagStartIndex = SkipSpaces(page, tagStartIndex)
                    Dim isStringInQuotationMark As Boolean = False
                    ' An opening quote is skipped and remembered so the closing one can be skipped
                    ' after the value.
                    If page(tagStartIndex) = """" Then
                        tagStartIndex = tagStartIndex + 1
                        isStringInQuotationMark = True
                    End If
                    Dim valueStartIndex = tagStartIndex
                    Do While Not page(tagStartIndex) = """"
                        ' add a character to string
                        value += page(tagStartIndex)
                        tagStartIndex = tagStartIndex + 1
                    Loop
                    If isStringInQuotationMark Then
                        tagStartIndex = tagStartIndex + 1
                    End If
                    ' if the attribute name is class
                    If wordOrDash.ToLower.Equals("class") Then
                        hasClass = True
                        ' This is a substring test, so a class such as lazyload already counts as
                        ' containing lazy.
                        If Not value.Contains("lazy") Then
                            Dim insertString As String = " lazy"
                            ' Inserted before the closing quote, so class="a" becomes class="a
                            ' lazy".
                            page = page.Insert(valueStartIndex + value.Length, insertString)
                            ' offset pointer
                            tagStartIndex = tagStartIndex + insertString.Length
                        End If
                    End If
                Loop
                ' tag img not contains class
                If Not hasClass Then
                    Dim insertString As String = "class=""lazy"" "
                    ' Inserted at the "/" or ">" that ended the attribute list, with a trailing
                    ' space before it.
                    page = page.Insert(tagStartIndex, insertString)
                    tagStartIndex = tagStartIndex + insertString.Length
                End If
                ' Steps past the end of the tag so the next ParseTagImg search starts after it.
                If page(tagStartIndex) = "/" Then
                    tagStartIndex = tagStartIndex + 1
                End If
                If page(tagStartIndex) = ">" Then
                    tagStartIndex = tagStartIndex + 1
                End If
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Returns the index just past "img" in the next tag at or after index, or -1 when there is
    ''' none. Spaces after "&lt;" are skipped and only three letters are compared,
    ''' case-insensitively, so "&lt; IMG" and "&lt;image" both match.
    ''' </summary>
    Public Shared Function ParseTagImg(page As String, index As Integer) As Integer
        Dim isTagImg As Boolean = False
        Do While index < page.Length And Not isTagImg
            Try
                ' The catch turns an out-of-range start index into -1, which ends the search.
                index = page.IndexOf("<", index)
            Catch ex As Exception
                index = -1
            End Try
            If index = -1 Then
                Exit Do
            End If
            index = index + 1
            index = SkipSpaces(page, index)
            Dim imgStr As String = "img"
            If index + imgStr.Length < page.Length AndAlso
                page.Substring(index, imgStr.Length).ToLower = imgStr Then
                index = index + 3
                isTagImg = True
            Else
                index = index + 1
            End If
        Loop
        If Not isTagImg Then
            index = -1
        End If
        Return index
    End Function

    ''' <summary>
    ''' Advances past space characters only; tabs and line breaks stop it.
    ''' </summary>
    Public Shared Function SkipSpaces(s As String, index As Integer) As Integer
        Do While s(index) = " "
            index = index + 1
        Loop
        Return index
    End Function

End Class
