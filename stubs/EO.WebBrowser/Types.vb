' Stand-in for the EO.WebBrowser engine's other types (see WebView.vb): requests, resource handlers,
' script calls, downloads, find sessions, the page's DOM, and the EO.WebEngine and EO.Base parts.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace EO.WebBrowser
    Public Delegate Sub WebViewClosedEventHandler(ByVal sender As Object, ByVal e As WebViewClosedEventArgs)
    Public Delegate Sub LaunchUrlEventHandler(ByVal sender As Object, ByVal e As LaunchUrlEventArgs)
    Public Delegate Sub LoadCompletedEventHandler(ByVal sender As Object, ByVal e As LoadCompletedEventArgs)
    Public Delegate Sub RequestPermissionEventHandler(ByVal sender As Object, ByVal e As RequestPermissionEventArgs)
    Public Delegate Sub BeforeRequestLoadHandler(ByVal sender As Object, ByVal e As BeforeRequestLoadEventArgs)
    Public Delegate Sub RequestEventHandler(ByVal sender As Object, ByVal e As RequestEventArgs)
    Public Delegate Sub ResponseEventHandler(ByVal sender As Object, ByVal e As ResponseEventArgs)
    Public Delegate Sub BeforeDownloadHandler(ByVal sender As Object, ByVal e As BeforeDownloadEventArgs)
    Public Delegate Sub DownloadEventHandler(ByVal sender As Object, ByVal e As DownloadEventArgs)
    Public Delegate Sub JSDialogEventHandler(ByVal sender As Object, ByVal e As JSDialogEventArgs)
    Public Delegate Sub JSExtInvokeHandler(ByVal sender As Object, ByVal e As JSExtInvokeArgs)
    Public Delegate Sub CommandEventHandler(ByVal sender As Object, ByVal e As CommandEventArgs)
    Public Delegate Sub RenderUnresponsiveEventHandler(ByVal sender As Object, ByVal e As RenderUnresponsiveEventArgs)
    Public Delegate Sub ScriptCallDoneHandler(ByVal sender As Object, ByVal e As ScriptCallDoneEventArgs)

    Public Delegate Sub MouseEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Public Enum ResourceType
        MainFrame
        SubFrame
        Image
        Script
        Xhr
        Other
    End Enum

    Public Enum ContextMenuMediaType
        None
        Image
        Video
        Audio
    End Enum

    Public Enum JSDialogType
        Alert
        Confirm
        Prompt
        Unload
    End Enum

    Public Enum DownloadState
        Started
        Paused
        Complete
        Canceled
    End Enum

    ''' <summary>
    ''' Only F is declared here, while the library's KeyCode covers the whole keyboard.
    ''' </summary>
    Public Enum KeyCode
        F = 70
    End Enum

    Public Class Request
        Public Sub New(ByVal url As String, ByVal resourceType As ResourceType)
            Me.Url = url
            Me.ResourceType = resourceType
        End Sub

        Public ReadOnly Property Url As String
        Public ReadOnly Property ResourceType As ResourceType
        Public ReadOnly Property Headers As New System.Collections.Specialized.NameValueCollection
    End Class

    ''' <summary>What a resource handler writes for a request.</summary>
    Public Class Response
        Public Property ContentType As String = "text/html"
        Public ReadOnly Property OutputStream As New MemoryStream
        Public Sub [End]()
        End Sub

        Friend Function GetText() As String
            Return Encoding.UTF8.GetString(OutputStream.ToArray())
        End Function
    End Class

    ''' <summary>Serves the requests it claims in place of the network.</summary>
    Public MustInherit Class ResourceHandler
        Protected Sub New()
        End Sub

        Protected Sub New(ByVal priority As Integer, ByVal bufferSize As Integer)
        End Sub

        Public Overridable Function Match(ByVal request As Request) As Boolean
            Return False
        End Function

        Public MustOverride Sub ProcessRequest(ByVal request As Request, ByVal response As Response)
    End Class

    ''' <summary>A script queued on a view, with its result once done.</summary>
    Public Class ScriptCall
        Private ReadOnly m_done As [Delegate]

        Public Sub New(ByVal script As String)
            Me.Script = script
        End Sub

        Public Sub New(ByVal script As String, ByVal done As EO.Base.Action)
            Me.Script = script
            m_done = done
        End Sub

        Public Sub New(ByVal script As String, ByVal done As ScriptCallDoneHandler)
            Me.Script = script
            m_done = done
        End Sub


        Public ReadOnly Property Script As String
        ''' <summary>
        ''' This stub never assigns Result or Exception, so both stay Nothing after Complete. The
        ''' library fills them with the script's return value or its error.
        ''' </summary>
        Public ReadOnly Property Result As Object
        Public ReadOnly Property Exception As Exception

        Friend Sub Complete(ByVal view As WebView)
            If TypeOf m_done Is ScriptCallDoneHandler Then
                m_done.DynamicInvoke(view, New ScriptCallDoneEventArgs(Me))
            ElseIf m_done IsNot Nothing Then
                m_done.DynamicInvoke()
            End If
        End Sub


        ''' <summary>
        ''' Empty body: the library cancels a pending script here, but the stub does nothing.
        ''' </summary>
        Public Sub Abort()
        End Sub
    End Class

    Public Class Shortcut
        Public Sub New(ByVal commandId As Integer, ByVal key As KeyCode, ByVal control As Boolean, ByVal alt As Boolean, ByVal shift As Boolean)
            Me.CommandId = commandId
            Me.Key = key
            Me.Control = control
            Me.Alt = alt
            Me.Shift = shift
        End Sub

        Public ReadOnly Property CommandId As Integer
        Public ReadOnly Property Key As KeyCode
        Public ReadOnly Property Control As Boolean
        Public ReadOnly Property Alt As Boolean
        Public ReadOnly Property Shift As Boolean
    End Class

    ''' <summary>Finds a text in the page's text and selects each match in turn.</summary>
    Public Class FindSession
        Private ReadOnly m_view As WebView
        Private ReadOnly m_matches As New List(Of Integer)
        Private ReadOnly m_length As Integer
        Private m_index As Integer = -1

        Friend Sub New(ByVal view As WebView, ByVal text As String, ByVal matchCase As Boolean)
            m_view = view
            m_length = text.Length
            Dim page As String = view.GetText()
            Dim comparison As StringComparison = If(matchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            If text <> "" Then
                Dim at As Integer = page.IndexOf(text, comparison)
                While at >= 0
                    m_matches.Add(at)
                    at = page.IndexOf(text, at + 1, comparison)
                End While
            End If
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_matches.Count
            End Get
        End Property

        Public ReadOnly Property Current As Integer
            Get
                Return m_index
            End Get
        End Property

        Public Sub [Next]()
            Move(1)
        End Sub

        Public Sub Previous()
            Move(-1)
        End Sub

        Private Sub Move(ByVal stepBy As Integer)
            If m_matches.Count = 0 Then Return
            m_index = (m_index + stepBy + m_matches.Count) Mod m_matches.Count
            m_view.SelectText(m_matches(m_index), m_length)
        End Sub

        Public Sub [Stop]()
            m_index = -1
            m_view.SelectText(0, 0)
        End Sub
    End Class

    Public Class DownloadItem
        Public Sub New(ByVal url As String, ByVal fullPath As String)
            Me.Url = url
            Me.FullPath = fullPath
        End Sub

        Public ReadOnly Property Url As String
        Public Property FullPath As String
        Public ReadOnly Property State As DownloadState = DownloadState.Started

        ''' <summary>
        ''' In this stub, Pause, Resume and Cancel only change State. No data is ever transferred,
        ''' whereas the library acts on the running download.
        ''' </summary>
        Public Sub Pause()
            If _State = DownloadState.Started Then _State = DownloadState.Paused
        End Sub

        Public Sub [Resume]()
            If _State = DownloadState.Paused Then _State = DownloadState.Started
        End Sub

        Public Sub Cancel()
            If _State = DownloadState.Started OrElse _State = DownloadState.Paused Then _State = DownloadState.Canceled
        End Sub

        Friend Sub Finish()
            _State = DownloadState.Complete
        End Sub

    End Class

    ''' <summary>A JavaScript object of the page: its properties by name.</summary>
    Public Class JSObject
        Private ReadOnly m_properties As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        Default Public Property Item(ByVal name As String) As Object
            Get
                Dim value As Object = Nothing
                m_properties.TryGetValue(name, value)
                Return value
            End Get
            Set(value As Object)
                m_properties(name) = value
            End Set
        End Property
    End Class

    Public Class JSFunction
        Inherits JSObject

        ''' <summary>
        ''' Returns Nothing without running anything. The library calls the JavaScript function and
        ''' returns its result.
        ''' </summary>
        Public Function Invoke(ByVal thisObject As JSObject, ParamArray args() As Object) As Object
            Return Nothing
        End Function
    End Class

    ''' <summary>The licence entry point: no key unlocks anything in the stand-in.</summary>
    Public NotInheritable Class Runtime
        Private Sub New()
        End Sub

        Public Shared Sub AddLicense(ByVal key As String)
        End Sub
    End Class

    Public Class WebViewClosedEventArgs
        Inherits EventArgs
    End Class

    Public Class LaunchUrlEventArgs
        Inherits EventArgs

        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub

        Public ReadOnly Property Url As String
        Public Property UseOSHandler As Boolean
    End Class

    Public Class LoadCompletedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal url As String)
            Me.Url = url
        End Sub

        Public ReadOnly Property Url As String
    End Class

    Public Class RequestPermissionEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Empty bodies: the library grants or refuses the page's request here, but the stub does
        ''' neither.
        ''' </summary>
        Public Sub Allow()
        End Sub

        Public Sub Deny()
        End Sub
    End Class

    Public Class BeforeRequestLoadEventArgs
        Inherits EventArgs

        Public Sub New(ByVal request As Request)
            Me.Request = request
        End Sub

        Public ReadOnly Property Request As Request
        Public Property Canceled As Boolean
    End Class

    Public Class RequestEventArgs
        Inherits EventArgs

        Public Sub New(ByVal request As Request)
            Me.Request = request
        End Sub

        Public ReadOnly Property Request As Request
    End Class

    Public Class ResponseEventArgs
        Inherits EventArgs

        Public Sub New(ByVal response As Response)
            Me.Response = response
        End Sub

        Public ReadOnly Property Response As Response
    End Class

    Public Class DownloadEventArgs
        Inherits EventArgs

        Public Sub New(ByVal item As DownloadItem)
            Me.Item = item
        End Sub

        Public ReadOnly Property Item As DownloadItem
    End Class

    Public Class BeforeDownloadEventArgs
        Inherits DownloadEventArgs

        Public Sub New(ByVal item As DownloadItem)
            MyBase.New(item)
        End Sub

        Public Property FilePath As String
            Get
                Return Item.FullPath
            End Get
            Set(value As String)
                Item.FullPath = value
            End Set
        End Property

        Public Property ShowDialog As Boolean
    End Class

    Public Class JSDialogEventArgs
        Inherits EventArgs

        Public Sub New(ByVal dialogType As JSDialogType, ByVal messageText As String, ByVal defaultPromptText As String)
            Me.DialogType = dialogType
            Me.MessageText = messageText
            Me.DefaultPromptText = defaultPromptText
        End Sub

        Public ReadOnly Property DialogType As JSDialogType
        Public ReadOnly Property MessageText As String
        Public ReadOnly Property DefaultPromptText As String

        ''' <summary>
        ''' Empty bodies: the library closes the script dialog with this answer, but the stub
        ''' ignores the call and the prompt text.
        ''' </summary>
        Public Sub OK()
        End Sub

        Public Sub OK(ByVal promptText As String)
        End Sub

        Public Sub Cancel()
        End Sub
    End Class

    Public Class JSExtInvokeArgs
        Inherits EventArgs

        Public Sub New(ByVal functionName As String, ByVal arguments() As Object)
            Me.FunctionName = functionName
            Me.Arguments = arguments
        End Sub

        Public ReadOnly Property FunctionName As String
        Public ReadOnly Property Arguments As Object()
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs

        Public Sub New(ByVal commandId As Integer)
            Me.CommandId = commandId
        End Sub

        Public ReadOnly Property CommandId As Integer
    End Class

    Public Class RenderUnresponsiveEventArgs
        Inherits EventArgs
    End Class

    Public Class ScriptCallDoneEventArgs
        Inherits EventArgs

        Public Sub New(ByVal scriptCall As ScriptCall)
            Me.Call = scriptCall
        End Sub

        Public ReadOnly Property [Call] As ScriptCall
    End Class
End Namespace

Namespace EO.WebBrowser.DOM
    ''' <summary>The page's window: its document.</summary>
    Public Class Window
        Inherits JSObject

        Public Sub New(ByVal document As Document)
            Me.document = document
        End Sub

        Public ReadOnly Property document As Document
    End Class

    ''' <summary>The elements of the page that carry an id or a name, with their attributes.</summary>
    Public Class Document
        Inherits JSObject

        Private ReadOnly m_elements As New List(Of Element)

        ''' <summary>
        ''' The stub builds this once from an HTML string with regular expressions and keeps only
        ''' elements that have an id or a name. Unlike the library's live DOM, it never reflects
        ''' later changes to the page.
        ''' </summary>
        Public Sub New(ByVal html As String)
            For Each tag As Match In Regex.Matches(If(html, ""), "<([a-zA-Z][a-zA-Z0-9]*)\b([^>]*)>")
                Dim element As New Element(tag.Groups(1).Value.ToLowerInvariant())
                For Each attribute As Match In Regex.Matches(tag.Groups(2).Value, "([a-zA-Z_:][-a-zA-Z0-9_:.]*)\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s""'>]+))")
                    Dim value As String = attribute.Groups(2).Value & attribute.Groups(3).Value & attribute.Groups(4).Value
                    element(attribute.Groups(1).Value.ToLowerInvariant()) = System.Net.WebUtility.HtmlDecode(value)
                Next
                If element.id <> "" OrElse element.name <> "" Then m_elements.Add(element)
            Next
        End Sub

        Public Function getElementById(ByVal id As String) As Element
            Return m_elements.FirstOrDefault(Function(e) e.id = id)
        End Function

        Public Function getElementsByName(ByVal name As String) As Element()
            Return m_elements.Where(Function(e) e.name = name).ToArray()
        End Function
    End Class

    Public Class Element
        Inherits JSObject

        Public Sub New(ByVal tagName As String)
            Me.tagName = tagName
        End Sub

        Public ReadOnly Property tagName As String

        Public ReadOnly Property id As String
            Get
                Return If(CStr(Me("id")), "")
            End Get
        End Property

        Public ReadOnly Property name As String
            Get
                Return If(CStr(Me("name")), "")
            End Get
        End Property
    End Class
End Namespace

Namespace EO.WebEngine
    Public Enum CacheFolderCleanUpPolicy
        AllOldVersions
        AllButCurrent
        All
    End Enum

    Public Class BrowserOptions
        Public Property AllowJavaScript As Boolean
        Public Property AllowJavaScriptDOMPaste As Boolean
        Public Property AllowJavaScriptAccessClipboard As Boolean
    End Class

    ''' <summary>The settings of an engine.</summary>
    Public Class EngineOptions
        Public Shared ReadOnly Property [Default] As New EngineOptions

        Public Property CachePath As String = ""
        Public Property DisableGPU As Boolean
        Public Property DisableSpellChecker As Boolean
        Public Property RemoteDebugPort As Integer
        Public Property AdditionalPluginsDirs As String()

        ''' <summary>
        ''' These three methods have empty bodies, so the browser options, media setting and schemes
        ''' passed in are dropped rather than applied to an engine.
        ''' </summary>
        Public Sub SetDefaultBrowserOptions(ByVal options As BrowserOptions)
        End Sub

        Public Sub AllowProprietaryMediaFormats()
        End Sub

        Public Sub RegisterCustomSchemes(ByVal schemes() As String)
        End Sub
    End Class

    ''' <summary>A browser engine instance: its options and cache folder, started or stopped.</summary>
    Public Class Engine
        Private Shared ReadOnly m_default As New Engine("Default", EngineOptions.Default)

        Private Sub New(ByVal name As String, ByVal options As EngineOptions)
            Me.Name = name
            Me.Options = options
        End Sub

        Public Shared ReadOnly Property [Default] As Engine
            Get
                Return m_default
            End Get
        End Property

        Public Shared Function Create(ByVal name As String) As Engine
            Return New Engine(name, New EngineOptions)
        End Function

        Public ReadOnly Property Name As String
        Public ReadOnly Property Options As EngineOptions
        Public Property AllowRestart As Boolean

        Public ReadOnly Property CachePath As String
            Get
                Return Options.CachePath
            End Get
        End Property

        ''' <summary>
        ''' Empty bodies: no engine process is started or stopped, and force is ignored.
        ''' </summary>
        Public Sub Start()
        End Sub

        Public Sub [Stop](ByVal force As Boolean)
        End Sub

        ''' <summary>Deletes the cache folder's contents; each policy clears all of it, since the stand-in keeps one version.</summary>
        Public Shared Sub CleanUpCacheFolders(ByVal policy As CacheFolderCleanUpPolicy)
            CleanUpCacheFolders(EngineOptions.Default.CachePath, policy)
        End Sub

        Public Shared Sub CleanUpCacheFolders(ByVal path As String, ByVal policy As CacheFolderCleanUpPolicy)
            If String.IsNullOrEmpty(path) OrElse Not Directory.Exists(path) Then Return
            For Each folder As String In Directory.GetDirectories(path)
                Directory.Delete(folder, True)
            Next
            For Each file As String In Directory.GetFiles(path)
                IO.File.Delete(file)
            Next
        End Sub
    End Class
End Namespace

Namespace EO.Base
    Public Delegate Sub Action()

    Public Class ExceptionEventArgs
        Inherits EventArgs

        Public Sub New(ByVal errorException As Exception)
            Me.ErrorException = errorException
        End Sub

        Public ReadOnly Property ErrorException As Exception
    End Class

    Public Class CrashDataEventArgs
        Inherits EventArgs
    End Class

    Public NotInheritable Class Runtime
        Private Sub New()
        End Sub

        Public Shared Property EnableEOWP As Boolean

        ''' <summary>
        ''' Nothing in this stub raises these events, while the library raises them on engine errors
        ''' and crashes.
        ''' </summary>
        Public Shared Event Exception As EventHandler(Of ExceptionEventArgs)
        Public Shared Event CrashDataAvailable As EventHandler(Of CrashDataEventArgs)

        ''' <summary>
        ''' Empty body: the path is ignored.
        ''' </summary>
        Public Shared Sub InitWorkerProcessExecutable(ByVal path As String)
        End Sub
    End Class
End Namespace
