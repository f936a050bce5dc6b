' Builds the HTML for a blank browser page from a resource template, fills an eight-cell gallery
' with screenshots or icons of the most visited domains, and caches the result for five minutes. A
' single shared instance holds the cache, and LoadEmptyPage hands the cached or rebuilt HTML to a
' WebView. Building walks the template through fixed FirstChild/NextSibling hops, so it depends on
' the template's exact layout, including the interleaved nodes that the paired NextSibling steps
' skip. Shortcut data comes from the frequent-domain table, and then for each domain from the
' visited-sites table and saved screenshot files.
Imports System.Data
Imports System.Drawing
Imports System.IO
Imports System.Xml

Public Class EmptyPageWithLinks

    Const loadImages As Boolean = True
    ''' <summary>
    ''' Set after each build and compared against the current time to expire the cache.
    ''' </summary>
    Private m_lastUpdateTime As Date = New Date(1900, 1, 1)
    ''' <summary>
    ''' Cached page markup. Empty means no build has happened yet, which GetEmptyPage treats as a
    ''' forced rebuild.
    ''' </summary>
    Private m_emptyPageHTML As String = ""

    Private Shared m_instance As EmptyPageWithLinks = Nothing

    ''' <summary>
    ''' Creates the one shared instance on first call. The private constructor keeps other code from
    ''' making more.
    ''' </summary>
    Public Shared Function GetInstance() As EmptyPageWithLinks
        If m_instance Is Nothing Then
            m_instance = New EmptyPageWithLinks
        End If
        Return m_instance
    End Function

    Private Sub New()

    End Sub

    ''' <summary>
    ''' From the contents div, steps two siblings to the presets link, then follows a fixed chain of
    ''' hops down to an image cell and sets its src to a base64 data URL of the presets icon
    ''' resource.
    ''' </summary>
    Private Sub AddIconToPresetsLink(ByVal nodeDivContents As XmlNode)
        Dim nodeA As XmlNode = nodeDivContents.NextSibling.NextSibling
        Dim nodeTable As XmlNode = nodeA.FirstChild.NextSibling.FirstChild.NextSibling.NextSibling.NextSibling
        Dim nodeTR As XmlNode = nodeTable.FirstChild.NextSibling
        Dim nodeTD As XmlNode = nodeTR.FirstChild.NextSibling.FirstChild.NextSibling
        Dim imgUrl As String = "data:image/png;base64,"
        Dim img As Image = ImageTools.GetResourceImageAsDrawingImage("8 Presets.ico")
        Dim imgBase64 As String = ImageTools.ImageToBase64String(img)
        nodeTD.Attributes.ItemOf("src").Value = imgUrl & imgBase64
    End Sub

    ''' <summary>
    ''' Parses the template resource into an XmlDocument, fills it, and stores the markup and build
    ''' time. It is public, so callers can force a refresh.
    ''' </summary>
    Public Sub BuildEmptyPage()

        Dim doc As XmlDocument = Sgml.HtmlDoc.GetReadyDoc(My.Resources.EmptyPageTemplate)

        PreparePageUsingTemplate(doc)
        m_emptyPageHTML = doc.InnerXml
        m_lastUpdateTime = DateTime.Now
    End Sub

    ''' <summary>
    ''' Rebuilds on first use or once more than five minutes have passed: a page built 4 minutes ago
    ''' is returned as is, while one built 6 minutes ago is rebuilt.
    ''' </summary>
    Private Function GetEmptyPage() As String

        If m_emptyPageHTML = "" Then
            BuildEmptyPage()
        Else
            Dim timeDiff As TimeSpan = DateTime.Now.Subtract(m_lastUpdateTime)
            If timeDiff.TotalMinutes > 5 Then
                BuildEmptyPage()
            End If
        End If

        Return m_emptyPageHTML
    End Function

    Public Sub LoadEmptyPage(ByVal webView As EO.WebBrowser.WebView)
        Dim html As String = GetEmptyPage()
        webView.LoadHtml(html)
    End Sub

    ''' <summary>
    ''' Walks the frequent-domain rows in table order and stops once eight domains have produced a
    ''' shortcut. Domains with no usable screenshot do not count toward the eight.
    ''' </summary>
    Private Function GetShortcuts() As List(Of EmptyPageShortcut)
        Dim res As List(Of EmptyPageShortcut) = New List(Of EmptyPageShortcut)

        Dim clsFrequent As clsFrequent = New clsFrequent()
        Dim resultCount As Integer = 0

        For Each resDomain As DataRow In clsFrequent.m_dataTable.Rows
            If resultCount >= 8 Then Exit For

            Dim domain As String = resDomain("Expr1")
            Dim rowAdded As Boolean = AddSiteOfDomainToList(domain, res)

            If rowAdded = True Then
                resultCount += 1
            End If
        Next

        Return res
    End Function

    ''' <summary>
    ''' Looks up the domain's visited sites with the highest Qty first and adds a shortcut for the
    ''' first one that has a saved screenshot file named by its ID. Returns whether a shortcut was
    ''' added.
    ''' </summary>
    Private Function AddSiteOfDomainToList(ByVal domain As String, ByRef list As List(Of EmptyPageShortcut)) As Boolean
        Dim siteAdded As Boolean = False

        ' Double quotes in the domain are doubled so the value stays inside the quoted literal:
        ' a"b becomes a""b.
        Dim query As String = "select * from VisitedSites WHERE [Domain] = """ & Replace(domain, """", """""") & """ order by Qty desc;"
        Dim clsDB As clsDB = New clsDB()

        Dim visitedSitesDT As DataTable = clsDB.SelectByQuery(query)

        If visitedSitesDT.Rows.Count > 0 Then

            For Each row As DataRow In visitedSitesDT.Rows

                Dim siteId As Integer = -1

                ' A null ID leaves siteId at -1, and that row is skipped.
                If row.IsNull("ID") = False Then
                    siteId = row("ID")
                End If

                If siteId <> -1 Then

                    ' The screenshot file is named after the site ID, so ID 42 is looked up as
                    ' 42.jpg in the visual history folder.
                    Dim imagePath As String = g_s_Folder_Visual_History & "\" & siteId & ".jpg"

                    If File.Exists(imagePath) Then
                        Dim listItem As EmptyPageShortcut = New EmptyPageShortcut()
                        Dim imageUrl As String = "data:image/png;base64,"

                        Dim clsIconIndicator As clsIconIndicator = New clsIconIndicator()
                        clsIconIndicator.Domain = domain
                        clsIconIndicator.GetDomainIcon()

                        ' HTTPS sites get no screenshot. Only a 30x30 copy of the domain icon goes
                        ' into m_largeIcon, which leaves m_imageUrl empty, and that later makes
                        ' ProcessGalleryNode swap the image for the notice block.
                        If VisualHistoryWindow.IsItHttpsPicture(siteId) Then
                            If Not clsIconIndicator.Icon Is Nothing Then
                                Dim small As Image = ImageTools.ResizeWinFormsImage(clsIconIndicator.Icon, New Windows.Size(30, 30))
                                listItem.m_largeIcon = imageUrl & ImageTools.ImageToBase64String(small)
                            End If
                        Else
                            Dim justCreated As Boolean = True
                            ' http://stackoverflow.com/questions/7350679/convert-a-bitmap-into-a-byte-array
                            Using original As New Bitmap(imagePath)
                                Using medium As Image = ImageTools.ResizeWinFormsImage(original, New Windows.Size(160, 130))
                                    listItem.m_imageUrl = imageUrl & ImageTools.ImageToBase64String(medium)
                                End Using
                            End Using
                        End If

                        ' The small icon is set for both kinds of site whenever the domain icon
                        ' was found.
                        If Not clsIconIndicator.Icon Is Nothing Then
                            listItem.m_icon = imageUrl & ImageTools.ImageToBase64String(clsIconIndicator.Icon)
                        End If

                        listItem.m_domain = domain

                        listItem.m_url = row("Address")

                        If Not row.IsNull("Description") Then
                            listItem.m_description = row("Description")
                        End If

                        list.Add(listItem)
                        siteAdded = True
                        ' Only the top-ranked site that has a screenshot is used for each domain.
                        Exit For

                    End If

                End If

            Next

        End If

        Return siteAdded
    End Function

    ''' <summary>
    ''' Reports whether any shortcut has this domain, and also overwrites each matching shortcut's
    ''' URL with the bare domain.
    ''' </summary>
    Private Function DomainExistsInList(ByVal domain As String, ByVal list As List(Of EmptyPageShortcut))
        Dim exists = False

        For Each listItem As EmptyPageShortcut In list
            If listItem.m_domain = domain Then
                listItem.m_url = domain
                exists = True
            End If
        Next

        Return exists
    End Function

    ''' <summary>
    ''' Navigates the template by fixed hops from html down to the content span, finds the contents
    ''' div and then the search div inside it, and takes the node two siblings after the search div
    ''' as the gallery table.
    ''' </summary>
    Private Sub PreparePageUsingTemplate(doc As XmlDocument)

        Dim listShortcuts As List(Of EmptyPageShortcut) = Nothing
        Dim nodeHTML As XmlNode = doc.FirstChild '(1) html'
        Dim nodeBody As XmlNode = nodeHTML.FirstChild.NextSibling.NextSibling.NextSibling '(3) body'
        Dim nodeName As String = nodeBody.Name

        Dim nodeDivContents, nodePresets, nodeGallery As XmlNode


        Dim node As XmlNode = nodeBody '(3)

        node = node.FirstChild.NextSibling '(4) div class wrapper
        node = node.FirstChild.NextSibling '(for a) div class header wrap

        node = node.FirstChild.NextSibling '(div class header)

        node = node.NextSibling.NextSibling '(div class content)

        node = node.FirstChild.NextSibling '(span class index)

        ' SearchForDiv moves node ByRef to the matching child div, or to Nothing if no child
        ' matches.
        SearchForDiv(node, "id", "contents")

        nodeDivContents = node 'this is span id="contents" ; for presetsUrl 

        ' This search starts inside the contents div, so divSearch must be a direct child of it.
        SearchForDiv(node, "id", "divSearch")

        nodeGallery = node.NextSibling.NextSibling
        nodePresets = node

        If node IsNot Nothing Then

            listShortcuts = GetShortcuts()

            If listShortcuts.Count > 0 Then

                Dim nodeTR As XmlNode = nodeGallery.FirstChild.NextSibling

                ' Shortcuts fill two rows of four. At index 0 and 4 the cell cursor jumps to the
                ' first cell of the current row and the row pointer advances, so index 5 lands on
                ' the second cell of row two.
                For nIndex As Integer = 0 To listShortcuts.Count - 1
                    If nIndex = 0 Or nIndex = 4 Then
                        node = nodeTR.FirstChild.NextSibling
                        nodeTR = nodeTR.NextSibling.NextSibling
                    End If

                    ProcessGalleryNode(doc, node, listShortcuts(nIndex))
                    node = node.NextSibling.NextSibling
                Next

            End If

            ' Cells past the last shortcut lose an inner child: with 3 shortcuts, cells 3 to 7 are
            ' stripped.
            ProcessUnusedGalleryNodes(listShortcuts.Count, nodeGallery)

            ' With no shortcuts at all, every cell is then also removed from its row.
            If listShortcuts.Count = 0 Then
                RemoveUnusedGalleryNodes(listShortcuts.Count, nodeGallery)
            End If

        End If

        ' Runs whether or not the gallery was found, using the contents node captured earlier.
        AddIconToPresetsLink(nodeDivContents)

    End Sub


    ''' <summary>
    ''' Uses the same two-rows-of-four walk as the fill loop, and removes the second child of the
    ''' inner div in each cell at or beyond startIndex. Does nothing when all 8 cells are filled.
    ''' </summary>
    Private Sub ProcessUnusedGalleryNodes(startIndex As Integer, nodeTable As XmlNode)
        If startIndex < 8 Then
            Dim nodeTR As XmlNode = nodeTable.FirstChild.NextSibling
            Dim nodeTD As XmlNode = Nothing

            For nIndex As Integer = 0 To 7
                If nIndex = 0 Or nIndex = 4 Then
                    nodeTD = nodeTR.FirstChild.NextSibling
                    nodeTR = nodeTR.NextSibling.NextSibling
                End If

                If nIndex >= startIndex Then
                    Dim nodeDiv As XmlNode = nodeTD.FirstChild.NextSibling

                    nodeDiv.RemoveChild(nodeDiv.FirstChild.NextSibling)
                End If
                nodeTD = nodeTD.NextSibling.NextSibling
            Next
        End If
    End Sub

    Private Sub ProcessGalleryNode(doc As XmlDocument, node As XmlNode, shortcut As EmptyPageShortcut)
        node = node.FirstChild.NextSibling 'td class gallery

        Dim nodeA As XmlNode = node.FirstChild.NextSibling 'a
        nodeA.Attributes.ItemOf("href").Value = "http://" & shortcut.m_url

        Dim nodeImg As XmlNode = nodeA.FirstChild.NextSibling 'img
        Dim imgUrl As String = shortcut.m_imageUrl
        If imgUrl = "" Then
            ReplaceImageForHTTPSSite(doc, nodeImg, shortcut.m_largeIcon)
        Else
            nodeImg.Attributes.ItemOf("src").Value = imgUrl
        End If

        Dim nodeTR As XmlNode = nodeImg.NextSibling

        If nodeTR IsNot Nothing Then
            nodeTR = nodeTR.NextSibling 'tr
            Dim nodeIcon As XmlNode = nodeTR.FirstChild.NextSibling

            nodeIcon.Attributes.ItemOf("src").Value = shortcut.m_icon

            Dim description As String = shortcut.m_description
            ' A 25-character description becomes its first 20 characters plus " ..".
            If description.Length > 20 Then
                description = description.Substring(0, 20) & " .."
            End If
            Dim nodeDescription As XmlNode = nodeIcon.NextSibling 'div
            nodeDescription.InnerText = description

        End If

    End Sub

    ''' <summary>
    ''' Removes cells from startIndex through the eighth. The next cell is captured before each
    ''' removal so the walk can continue.
    ''' </summary>
    Private Sub RemoveUnusedGalleryNodes(startIndex As Integer, nodeTable As XmlNode)
        If startIndex < 8 Then

            Dim nodeTR As XmlNode = nodeTable.FirstChild.NextSibling
            Dim nodeTD As XmlNode = Nothing

            For nIndex As Integer = 0 To 7
                If nIndex = 0 Or nIndex = 4 Then
                    nodeTD = nodeTR.FirstChild.NextSibling
                    nodeTR = nodeTR.NextSibling.NextSibling
                End If

                If nIndex < startIndex Then
                    ' Kept cells are only stepped over.
                    nodeTD = nodeTD.NextSibling.NextSibling
                Else
                    Dim nodeTDToReplace As XmlNode = nodeTD.NextSibling.NextSibling

                    nodeTD.ParentNode.RemoveChild(nodeTD)
                    nodeTD = nodeTDToReplace

                End If

            Next
        End If
    End Sub

    Private Sub ReplaceHTMLSymbols(ByRef str As String)
        ' Ampersands go first, so the entities added afterwards, such as &lt;, are not escaped
        ' again into &amp;lt;.
        str = str.Replace("&", "&amp;")
        str = str.Replace("<", "&lt;")
        str = str.Replace(">", "&gt;")

        Dim sChars(1) As Char
        Dim sText As String

        ' Each following block pairs one punctuation, spacing, direction-mark or currency code
        ' point with its named HTML entity.
        sChars(0) = ChrW(&H2002)
        sText = New String(sChars)
        str = str.Replace(sText, "&ensp;")

        sChars(0) = ChrW(&H2003)
        sText = New String(sChars)
        str = str.Replace(sText, "&emsp;")

        sChars(0) = ChrW(&H2009)
        sText = New String(sChars)
        str = str.Replace(sText, "&thinsp;")

        sChars(0) = ChrW(&H200C)
        sText = New String(sChars)
        str = str.Replace(sText, "&zwnj;")

        sChars(0) = ChrW(&H200D)
        sText = New String(sChars)
        str = str.Replace(sText, "&zwj;")

        sChars(0) = ChrW(&H200E)
        sText = New String(sChars)
        str = str.Replace(sText, "&lrm;")

        sChars(0) = ChrW(&H200F)
        sText = New String(sChars)
        str = str.Replace(sText, "&rlm;")

        sChars(0) = ChrW(&H2013)
        sText = New String(sChars)
        str = str.Replace(sText, "&ndash;")

        sChars(0) = ChrW(&H2014)
        sText = New String(sChars)
        str = str.Replace(sText, "&mdash;")

        sChars(0) = ChrW(&H2018)
        sText = New String(sChars)
        str = str.Replace(sText, "&lsquo;")

        sChars(0) = ChrW(&H2019)
        sText = New String(sChars)
        str = str.Replace(sText, "&rsquo;")

        sChars(0) = ChrW(&H201A)
        sText = New String(sChars)
        str = str.Replace(sText, "&sbquo;")

        sChars(0) = ChrW(&H201C)
        sText = New String(sChars)
        str = str.Replace(sText, "&ldquo;")

        sChars(0) = ChrW(&H201D)
        sText = New String(sChars)
        str = str.Replace(sText, "&rdquo;")

        sChars(0) = ChrW(&H201E)
        sText = New String(sChars)
        str = str.Replace(sText, "&bdquo;")

        sChars(0) = ChrW(&H2020)
        sText = New String(sChars)
        str = str.Replace(sText, "&dagger;")

        sChars(0) = ChrW(&H2021)
        sText = New String(sChars)
        str = str.Replace(sText, "&Dagger;")

        sChars(0) = ChrW(&H2030)
        sText = New String(sChars)
        str = str.Replace(sText, "&permil;")

        sChars(0) = ChrW(&H2039)
        sText = New String(sChars)
        str = str.Replace(sText, "&lsaquo;")

        sChars(0) = ChrW(&H203A)
        sText = New String(sChars)
        str = str.Replace(sText, "&rsaquo;")

        sChars(0) = ChrW(&H20AC)
        sText = New String(sChars)
        str = str.Replace(sText, "&euro;")

    End Sub

    ''' <summary>
    ''' Builds a div with class httpsDiv that holds the large icon img and a notice div with class
    ''' httpImageText. It puts this div in the old img's place and hands it back through nodeImg.
    ''' </summary>
    Private Sub ReplaceImageForHTTPSSite(doc As XmlDocument, ByRef nodeImg As XmlNode, largeIcon As String)

        Dim imgParent As XmlNode = nodeImg.ParentNode

        Dim imgNew As XmlNode = doc.CreateNode(XmlNodeType.Element, "div", Nothing)
        Dim divText As XmlNode = doc.CreateNode(XmlNodeType.Element, "div", Nothing)
        Dim divIcon As XmlNode = doc.CreateNode(XmlNodeType.Element, "img", Nothing)

        ' A freshly created element has no src attribute, so one is appended before its value is
        ' set.
        If divIcon.Attributes.ItemOf("src") Is Nothing Then
            Dim attr = doc.CreateAttribute("src")
            divIcon.Attributes.Append(attr)
        End If

        divIcon.Attributes.ItemOf("src").Value = largeIcon

        Dim sHTML = String.Format("By security reasons screenshots from secured {0} locations are not displayed", "<span style=""color:red"">" & "https://" & "</span>")
        divText.InnerXml = sHTML

        Dim attrText As XmlAttribute = doc.CreateAttribute("class")
        attrText.Value = "httpImageText"
        divText.Attributes.Append(attrText)

        imgNew.AppendChild(divIcon)
        imgNew.AppendChild(divText)

        Dim classAttr As XmlAttribute = doc.CreateAttribute("class")
        classAttr.Value = "httpsDiv"
        imgNew.Attributes.Append(classAttr)

        ' Inserting before removing keeps the new block in the img's former position.
        imgParent.InsertBefore(imgNew, nodeImg)

        imgParent.RemoveChild(nodeImg)

        nodeImg = imgNew
    End Sub

    ''' <summary>
    ''' Moves node ByRef to its first child div that has the given attribute value. If no child
    ''' matches, the loop runs off the end and node becomes Nothing, and a node passed in as Nothing
    ''' stays Nothing.
    ''' </summary>
    Private Sub SearchForDiv(ByRef node As XmlNode, attrName As String, attrValue As String)
        If node IsNot Nothing Then
            node = node.FirstChild
            While node IsNot Nothing
                If node.Name = "div" Then
                    For Each xattr In node.Attributes
                        If xattr.Name = attrName And xattr.Value = attrValue Then
                            Exit Sub
                        End If
                    Next
                End If
                node = node.NextSibling
            End While
        End If
    End Sub

End Class
