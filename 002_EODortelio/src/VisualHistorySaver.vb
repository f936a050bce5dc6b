Imports EO.Wpf
Imports EO.WebBrowser
Imports EO.WebEngine
Imports System.Windows
Imports System.Windows.Controls
Imports System.IO
Imports System.Threading

Public Class VisualHistorySaver
        Dim m_webView As WebView
        Dim m_domain As String

    Public Sub New(ByVal webView As WebView, sDomain As String)
        m_webView = webView
        m_domain = sDomain
    End Sub

    Public Sub Save(ByVal dispatcher As System.Windows.Threading.Dispatcher)
        ' Despite the ParameterizedThreadStart type, no thread is started; the dispatcher invokes
        ' the method with Nothing as its argument.
        dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New ParameterizedThreadStart(AddressOf SaveVisualHistoryThread), Nothing)
    End Sub

    Private Sub SaveVisualHistoryThread()
        Try

            ' A view that is not ready is skipped entirely, so nothing is stored for it.
            If m_webView.IsReady = False Then
                Exit Sub
            End If

            Dim iID As Integer = 0
            Dim bmp As System.Drawing.Bitmap = Nothing
            Dim sTitle As String
            Dim sTitleTemp As String
            Dim addres As String
            Dim zoom As Integer
            Dim sMainText As String
            Dim bHttps As Boolean = False
            ' Defaults to 1 (save the screenshot); only https addresses ask the database for a
            ' different value.
            Dim isScrrenShotAllowed As Integer = 1

            sTitleTemp = m_webView.Title
            sTitle = sTitleTemp
            addres = m_webView.Url
            zoom = CInt(m_webView.ZoomFactor)

            Try

                'Apostrof handle
                sTitle = Trim$(sTitle)
                ' The title is trimmed and cut to 250 characters, then its apostrophes are
                ' doubled, so "It's" is stored as "It''s".
                sTitle = sTitle.Substring(0, Math.Min(sTitle.Length, 250))
                'total sql length to 250 chars
                sTitle = Replace(sTitle, "'", "''")
                If Len(sTitle) = 0 Then
                    ' An empty title is stored as a single space, never as an empty value.
                    sTitle = " "
                End If

                If Len(addres) > 250 Then
                    'total sql length sql to 250 chars
                    'also to prevent an overflow
                    addres = Left$(addres, 250)
                End If


                'dont save if url contains #
                If (InStr(addres, "#") > 0) Then
                    Exit Sub
                End If

                'or when url if empty
                If addres = "" Or addres Like "*blank.html" Then
                    Exit Sub
                End If

                'or when url is www.
                If LCase(addres) = "www." Then
                    Exit Sub
                End If
                bHttps = Left(addres, Len("https://")) = "https://"
                If bHttps = True Then

                    isScrrenShotAllowed = Database.iScreenshotIsAllowed(addres)
                End If

                addres = cleanAddres(addres)

                If Right$(addres, 1) = "/" Then
                    addres = addres.Substring(0, Len(addres) - 1)
                End If
                If addres = "" Then
                    Exit Sub
                End If

                addres = addres.Substring(0, Math.Min(addres.Length, 250))

                sMainText = m_webView.GetText()


                ' Non-empty page text is wrapped as Quote from example.com/path :" followed by a
                ' line break, the text and a closing quote, and then its apostrophes are doubled.
                If sMainText > "" Then
                    sMainText = "Quote from " & addres & " :" & Chr(34) & Chr(13) & Chr(10) + sMainText + Chr(34)
                End If
                sMainText = Replace(sMainText, "'", "''")
                If sMainText = "" Then
                    sMainText = " "
                End If


                ' A positive ID means the address already exists and its row is updated; otherwise
                ' the insert returns the new ID, and only a positive one counts as saved.
                iID = Database.GetVisitedSitesID(addres)
                Dim bVisitedSiteSavedOK As Boolean = False
                If iID > 0 Then
                    bVisitedSiteSavedOK = Database.UpdateVisitedSites(iID, addres, 0, sMainText, sTitle, m_domain)
                Else
                    iID = Database.InsertVisitedSites(addres, 0, sMainText, sTitle, m_domain)
                    bVisitedSiteSavedOK = iID > 0

                End If

                Database.InsertOrUpdateVisitedDomains(m_domain, sTitle)

                ' A capture is taken only after the row is saved, because the image file is named
                ' by its ID.
                If bVisitedSiteSavedOK Then
                    ' Screenshot
                    bmp = m_webView.Capture(True)
                    If Not bmp Is Nothing Then
                        Try
                            SaveBMP(bmp, isScrrenShotAllowed, iID, bHttps)
                        Finally
                            bmp.Dispose()
                        End Try
                    End If
                End If

                If Not bmp Is Nothing Then
                    bmp.Dispose()
                End If
            Catch ex As Exception
                Console.Write(ex.ToString)
            End Try

        Catch ex As Exception
            Console.Write(ex.ToString)
        End Try


    End Sub

    Shared Function cleanAddres(sAddress As String) As String

        Dim addres As String = ""

        ' An empty or Nothing address returns "" at once.
        If sAddress = "" Then
            addres = ""
            Return ""

        End If
        sAddress = Trim$(sAddress)
        sAddress = Replace(sAddress, "http://", "")
        sAddress = Replace(sAddress, "https://", "")
        sAddress = Replace(sAddress, "www.", "")
        sAddress = Replace(sAddress, "ftp://", "")

        'clean up
        If Right$(sAddress, 1) = "/" And Len(sAddress) > 1 Then sAddress = sAddress.Substring(0, Len(sAddress) - 1)
        sAddress = Replace(sAddress, "'", "''")
        addres = sAddress
        Return addres

    End Function


    ''' <summary>
    ''' Writes to the visual history folder as the ID plus ".jpg", for example "42.jpg". A value of
    ''' -1 copies "No image.jpg" from the program folder, and 1 saves the capture. A value of 0
    ''' saves a resource logo for https addresses and the capture otherwise, and any other value
    ''' writes nothing.
    ''' </summary>
    Public Shared Sub SaveBMP(bmp As System.Drawing.Bitmap, isScrrenShotAllowed As Integer, iID As Integer, isHttpsURL As Boolean)

        Dim sPath As String = GlobalVariables.g_s_Folder_Visual_History & "\" & iID.ToString
        Dim sPath2 As String = sPath & ".jpg"
        If isScrrenShotAllowed = -1 Then
            Using image As System.Drawing.Bitmap = New System.Drawing.Bitmap(App.ExeDir & "\No image.jpg")
                image.Save(sPath2, System.Drawing.Imaging.ImageFormat.Jpeg)
            End Using
        End If

        If isScrrenShotAllowed = 1 Then

            ' File.Delete does not throw when the file is missing, so a first save for an ID also
            ' works.
            File.Delete(sPath2)
            bmp.Save(sPath2, System.Drawing.Imaging.ImageFormat.Jpeg)
        End If

        If isScrrenShotAllowed = 0 Then
            'screenshot is not allowed for this web site
            ' for an https web site save the secure logo instead of the screenshot
            If isHttpsURL Then
                Dim img As System.Drawing.Image
                img = ImageTools.GetResourceImageFromImagesAsDrawingImage("Https screenshots.jpg")
                File.Delete(sPath2)
                img.Save(sPath2, System.Drawing.Imaging.ImageFormat.Jpeg)
            Else
                File.Delete(sPath2)
                bmp.Save(sPath2, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
        End If
    End Sub


End Class
