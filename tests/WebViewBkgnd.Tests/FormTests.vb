Imports System.Drawing
Imports System.Reflection
Imports EO.WebBrowser
Imports WebViewBkgnd

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the form through its private controls and fields, raises its events by reflection, and
''' lets messages pump so the view can load.
''' </summary>
Public Class FormTests
    Implements IDisposable

    ''' <summary>
    ''' Shown at construction so its Handle exists when it is passed as the parent of each opened
    ''' form.
    ''' </summary>
    Private ReadOnly owner As New Form
    Private ReadOnly forms As New List(Of frmWinForm)

    Public Sub New()
        owner.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In forms
            ' A form can be closed inside a test, or added twice when FormService reuses it, so
            ' only those not yet disposed are closed.
            If Not f.IsDisposed Then f.Close()
        Next
        owner.Dispose()
    End Sub

    Private Function Open(url As String, Optional onlyOne As Boolean = True, Optional topMost As Boolean = True) As frmWinForm
        ' The first four numbers are left, top, width and height, which is why the test checks
        ' Bounds against (30, 40, 560, 330).
        Dim f As frmWinForm = CType(frmWinForm.FormService(30, 40, 560, 330, url, topMost, onlyOne, owner.Handle), frmWinForm)
        forms.Add(f)
        ' Twenty rounds of DoEvents give the form and view time to handle pending messages before
        ' the test reads them.
        For i = 1 To 20
            Application.DoEvents()
        Next
        Return f
    End Function

    Private Shared Function Part(Of T)(f As Object, name As String) As T
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim p = f.GetType().GetProperty(name, flags)
        ' A property of that name is tried first, then a field; if neither exists, GetField
        ' returns Nothing and the call fails.
        Return CType(If(p IsNot Nothing, p.GetValue(f), f.GetType().GetField(name, flags).GetValue(f)), T)
    End Function

    Private Shared Function View(f As frmWinForm) As WebView
        Return Part(Of WebView)(f, "m_WebView")
    End Function

    Private Shared Sub Raise(target As Object, eventName As String, ParamArray args() As Object)
        ' For an event E, Visual Basic keeps its delegate in a private field named EEvent, so
        ' invoking that field raises the event as the view would; it fails if no handler is
        ' attached.
        Dim handler = CType(target.GetType().GetField(eventName & "Event", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target), [Delegate])
        handler.DynamicInvoke(args)
    End Sub

    Private Shared Sub Press(control As Control, key As Keys)
        ' OnKeyDown is protected, so the key is delivered by reflection as if the control had
        ' received it.
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {New KeyEventArgs(key)})
    End Sub

    Private Shared Sub Type(f As frmWinForm, address As String)
        Dim box = Part(Of TextBox)(f, "m_txtURL")
        box.Text = address
        ' Character 13 is Enter, which the address box is expected to treat as a request to
        ' navigate.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {New KeyPressEventArgs(ChrW(13))})
    End Sub

    <Fact>
    Public Sub FormServiceOpensAFormOrReusesTheFirstOne()
        Dim first = Open("http://a.example/", topMost:=False)
        Assert.Equal(New Rectangle(30, 40, 560, 330), first.Bounds)
        Assert.False(first.TopMost)
        Assert.Equal("http://a.example/", View(first).Url)

        ' onlyOne defaults to True, so the first form is reused and navigated; it keeps TopMost
        ' False even though this call asks for True.
        Dim again = Open("http://b.example/")
        Assert.Same(first, again)
        Assert.Equal("http://b.example/", View(first).Url)
        Assert.False(first.TopMost)

        ' With onlyOne False, a second form is made and takes the topMost argument.
        Dim other = Open("http://c.example/", onlyOne:=False)
        Assert.NotSame(first, other)
        Assert.True(other.TopMost)
    End Sub

    <Fact>
    Public Sub ButtonsAndEnterNavigateAndNoAddressShowsTheHelloPage()
        ' An empty address is expected to show the built-in page titled "Hello".
        Dim f = Open("")
        Assert.Equal("Hello", View(f).Title)
        Assert.Contains("Hello!", View(f).GetText())

        ' The buttons take the history's state as it was before each step.
        Type(f, "http://a.example/")
        Type(f, "http://b.example/")
        Part(Of TextBox)(f, "m_txtURL").Text = "http://c.example/"
        Part(Of Button)(f, "btnReset").PerformClick()
        Assert.Equal("http://c.example/", View(f).Url)
        Part(Of Button)(f, "btnBack").PerformClick()
        Assert.Equal("http://b.example/", Part(Of TextBox)(f, "m_txtURL").Text)
        Part(Of Button)(f, "btnBack").PerformClick()
        Assert.Equal("http://a.example/", Part(Of TextBox)(f, "m_txtURL").Text)
        Part(Of Button)(f, "btnForward").PerformClick()
        Assert.Equal("http://b.example/", View(f).Url)


    End Sub

    <Fact>
    Public Sub BlockedAddressesAreStoppedAndOthersAreRecorded()
        Dim f = Open("http://start.example/")
        ' A GUID in the host keeps rows left by earlier runs from adding to this address's count.
        Dim address = "http://visit" & Guid.NewGuid().ToString("N") & ".example/page"
        ' This address is expected to be refused, so the view stays on the start page and the log
        ' gets no row for it.
        Type(f, "http://ads.doubleclick.net/banner")
        Assert.Equal("http://start.example/", View(f).Url)
        Type(f, address)
        Type(f, "http://start.example/")
        Type(f, address)
        Assert.Equal(address, View(f).Url)

        Dim log As New galnenexDataSet.VisitedSitesDataTable
        f.adapt.Fill(log)
        Dim visit = log.Single(Function(r) r.Address = address)
        ' Two visits to the same address are expected to add up in one row, not to make two rows.
        Assert.Equal(2, visit.Qty)
        Assert.Equal(address.Substring(7).Split("/"c)(0), visit.Domain)
        Assert.DoesNotContain(log, Function(r) r.Address.Contains("doubleclick"))
    End Sub

    <Fact>
    Public Sub TheBoxesSetTopMostAndRaiseSyncChanged()
        Dim f = Open("http://a.example/")
        ' Starts as Nothing, so Assert.False fails if SyncChanged is never raised.
        Dim synced As Boolean? = Nothing
        AddHandler f.SyncChanged, Sub(s) synced = s
        f.chkTopMost.Checked = False
        Assert.False(f.TopMost)
        f.chkSyncResize.Checked = False
        Assert.False(synced)
    End Sub

    <Fact>
    Public Sub EscapeOnTheFormOrInTheViewTogglesActivation()
        Dim f = Open("http://a.example/")
        Dim states As New List(Of Boolean)
        AddHandler f.ActivateChanged, Sub(a) states.Add(a)
        Press(f, Keys.Escape)
        Assert.StartsWith("HyperTouch is deactivated", f.Text)
        ' The first child of the page area gets the same Escape, and the state flips back, so both
        ' places toggle one shared flag.
        Press(Part(Of PictureBox)(f, "PictureBox1").Controls(0), Keys.Escape)
        Assert.StartsWith("HyperTouch is ACTIVATED", f.Text)
        Assert.Equal({False, True}, states)
    End Sub

    <Fact>
    Public Sub EventsReachTheCallerAndTheTitleFollowsThePage()
        Dim f = Open("http://a.example/")
        Dim asked As NewWindowEventArgs = Nothing
        Dim closed = False
        AddHandler f.NewWindowToParent, Sub(e) asked = e
        AddHandler f.ExtClose, Sub() closed = True

        Dim request As New NewWindowEventArgs("http://new.example/")
        ' The form is expected to pass the very same argument object on to its caller.
        Raise(View(f), "NewWindow", View(f), request)
        Assert.Same(request, asked)

        Raise(View(f), "ConsoleMessage", View(f), New ConsoleMessageEventArgs("page.js", 3, "hi"))
        Assert.Equal({"page.js line# 3:hi"}, Part(Of IEnumerable(Of String))(f, "m_Messages"))

        View(f).LoadHtml("<html><head><title>Page title</title></head><body></body></html>")
        Assert.Equal("Page title", f.Text)

        f.Close()
        Assert.True(closed)
    End Sub

    <Fact>
    Public Sub ResizingMovesThePageAreaAndBothBoxes()
        Dim f = Open("http://a.example/")
        f.Height = 430
        Dim area = Part(Of PictureBox)(f, "PictureBox1")
        ' The page area fills the height below its top, less 60 pixels and the height of the check
        ' box under it.
        Assert.Equal(f.Height - area.Top - 60 - f.chkTopMost.Height, area.Height)
        ' Both boxes sit 20 pixels below the page area, so they move when the form is resized.
        Assert.Equal(area.Bottom + 20, f.chkTopMost.Top)
        Assert.Equal(area.Bottom + 20, f.chkSyncResize.Top)
    End Sub

    <Fact>
    Public Sub WFormCreateMakesANewFormEachCall()
        Dim maker As New WForm
        ' Each Create call is expected to return a new form, never a cached one.
        Dim a = maker.Create()
        Dim b = maker.Create()
        Assert.NotSame(a, b)
        a.Dispose()
        b.Dispose()
    End Sub
End Class
