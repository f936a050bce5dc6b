''' <summary>
''' Tracks which image the mouse pointer is over in an EO.WebBrowser page. AttachEventsToImages
''' queues script that hooks mouse enter and leave on each image and reports back through
''' eoWebBrowser.extInvoke. WebView_JSExtInvoke turns those reports into the current image src,
''' which ImageURL exposes, or an empty string. DetachEvents queues script that clears the page
''' hooks, unsubscribes from JSExtInvoke and resets the state.
''' </summary>
Public Class ImageDownloader
    Dim m_imageURL As String = ""
    Dim m_isOverImage As Boolean = False
    Dim m_scriptCallResult As EO.WebBrowser.ScriptCall = Nothing

    Public Sub New()
    End Sub
    Public ReadOnly Property ImageURL As String
        Get
            Return m_imageURL
        End Get
    End Property
    Public Sub AttachEventsToImages(ByVal webView As EO.WebBrowser.WebView)
        ' A script from an earlier call that is still queued gets aborted; ScriptCallback clears
        ' the field once a script has run, so only a pending one is aborted here.
        If Not m_scriptCallResult Is Nothing Then
            m_scriptCallResult.Abort()
        End If
        ' Any handler from a previous call is removed first, so only one handler is attached.
        RemoveHandler webView.JSExtInvoke, AddressOf WebView_JSExtInvoke
        AddHandler webView.JSExtInvoke, AddressOf WebView_JSExtInvoke

        ' State is reset because the pointer position on the page is unknown until the next enter
        ' event.
        m_isOverImage = False
        m_imageURL = ""


        Dim scriptContent As String = ""
        scriptContent = scriptContent & "function image_enter(){" & _
                                            "       eoWebBrowser.extInvoke(""AttachEventsToImages_enter"", [this.src]);" & ControlChars.NewLine & _
                                            "   };" & ControlChars.NewLine
        scriptContent = scriptContent & "function mouse_leave(){" & _
                                            "       eoWebBrowser.extInvoke(""AttachEventsToImages_leave"", []);" & ControlChars.NewLine & _
                                            "   };" & ControlChars.NewLine


        ' document.images is read when the script runs, so images added to the page later get no
        ' handlers until this method is called again.
        scriptContent = scriptContent & "var images = document.images;" & ControlChars.NewLine
        scriptContent = scriptContent & "for (var i=0; i<images.length; i++)" & ControlChars.NewLine
        scriptContent = scriptContent & "{" & ControlChars.NewLine
        ' Both the over/enter and the leave/out pairs call the same functions, so a repeated enter
        ' or leave just sets the same state again.
        scriptContent = scriptContent & "   images[i].onmouseover = image_enter;"
        scriptContent = scriptContent & "   images[i].onmouseenter = image_enter;"
        scriptContent = scriptContent & "   images[i].onmouseleave = mouse_leave;"

        scriptContent = scriptContent & "   images[i].onmouseout = mouse_leave;"
        scriptContent = scriptContent & "}" & ControlChars.NewLine

        Dim myScriptCall As String = scriptContent
        Dim s = New EO.WebBrowser.ScriptCall(myScriptCall, AddressOf ScriptCallback)
        m_scriptCallResult = webView.QueueScriptCall(s)
    End Sub
    Public Sub DetachEvents(ByVal webView As EO.WebBrowser.WebView)
        Dim scriptContent As String = ""
        scriptContent = scriptContent & "function image_enter(){" & _
                                            "       eoWebBrowser.extInvoke(""AttachEventsToImages_enter"", [this.src]);" & ControlChars.NewLine & _
                                            "   };" & ControlChars.NewLine
        scriptContent = scriptContent & "function mouse_leave(){" & _
                                            "       eoWebBrowser.extInvoke(""AttachEventsToImages_leave"", []);" & ControlChars.NewLine & _
                                            "   };" & ControlChars.NewLine
        scriptContent = scriptContent & "var images = document.images;" & ControlChars.NewLine
        scriptContent = scriptContent & "for (var i=0; i<images.length; i++)" & ControlChars.NewLine
        scriptContent = scriptContent & "{" & ControlChars.NewLine
        scriptContent = scriptContent & "    images[i].onmouseover = null;"
        scriptContent = scriptContent & "    images[i].onmouseenter = null;"
        scriptContent = scriptContent & "    images[i].onmouseleave = null;"

        scriptContent = scriptContent & "    images[i].onmouseout = null;"
        scriptContent = scriptContent & "}" & ControlChars.NewLine

        Dim myScriptCall As String = scriptContent
        ' Queued without a callback and without touching m_scriptCallResult.
        webView.QueueScriptCall(myScriptCall)
        ' Unsubscribing right away means page callbacks no longer change ImageURL, and the cleared
        ' state reports no image.
        RemoveHandler webView.JSExtInvoke, AddressOf WebView_JSExtInvoke
        m_imageURL = ""
        m_isOverImage = False
    End Sub
    Private Sub ScriptCallback()
        Me.m_scriptCallResult = Nothing
    End Sub
    Private Sub WebView_JSExtInvoke(sender As Object, e As EO.WebBrowser.JSExtInvokeArgs)
        If e.FunctionName = "AttachEventsToImages_enter" Then
            m_isOverImage = True
            ' Argument 0 is the hovered image's src, as sent by image_enter.
            m_imageURL = CType(e.Arguments(0), String)
        ElseIf e.FunctionName = "AttachEventsToImages_leave" Then
            m_imageURL = ""
            m_isOverImage = False
        End If
    End Sub
End Class
