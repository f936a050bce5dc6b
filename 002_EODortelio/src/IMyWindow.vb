''' <summary>
''' What a window that hosts a browser offers to the export, quoting and resource-handling code:
''' the main window, the split-view pane and the references window.
''' </summary>
Public Interface IMyWindow
    Sub CommonQuoteCopy(ByVal view As EO.WebBrowser.WebView)
    Function GetWebView() As EO.WebBrowser.WebView
    Function GetWebControl() As WebControlEx
    Function IsUseImages() As Boolean
    Sub MagicCopy(ByVal source As String)
    Sub OpenImageInNewTab(ByVal imageURL As String)
    Function IsMagicCopyEnabled() As Boolean
    Sub ResumeMagicCopyTimer()
    Sub TemporarilyStopMagicCopyTimer()
End Interface
