/*
 * xUnit tests that check frmWinForm as a caller opens it through FormService: bounds and starting
 * address, Enter and the buttons that load pages and walk history, copying from the page, layout
 * on resize, and the close event. xUnit builds a fresh class instance per test, so each test gets
 * its own owner and form, and Dispose frees both. The assembly attribute runs tests one at a time,
 * which matters because one test uses the process-wide clipboard.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using SelectedWordForm;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class FormServiceTests : IDisposable
{
    readonly Form owner = new Form();
    readonly frmWinForm form;

    public FormServiceTests()
    {
        owner.Show();
        form = (frmWinForm)frmWinForm.FormService(30, 40, 640, 365, "http://a.example/", owner.Handle);
        // Pumps pending window messages so the form is shown and its first load is handled before
        // any assertion runs.
        for (int i = 0; i < 20; i++) Application.DoEvents();
    }

    public void Dispose()
    {
        form.Dispose();
        owner.Dispose();
    }

    /// <summary>
    /// Finds a property by name whether public or not; a misspelt name makes GetProperty return
    /// null, so GetValue then throws.
    /// </summary>
    static T Member<T>(object o, string name) =>
        (T)o.GetType().GetProperty(name, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(o);

    TextBox Address => Member<TextBox>(form, "m_txtURL");
    Button Button(string name) => Member<Button>(form, name);

    /// <summary>
    /// Calls the protected Control.OnKeyPress with a carriage return, so the address box's KeyPress
    /// handlers run as if Enter were typed.
    /// </summary>
    void PressEnter() =>
        typeof(Control).GetMethod("OnKeyPress", BindingFlags.Instance | BindingFlags.NonPublic)
            .Invoke(Address, new object[] { new KeyPressEventArgs('\r') });

    [Fact]
    public void FormServiceShowsTheFormAtTheBoundsWithTheAddress()
    {
        Assert.True(form.Visible);
        Assert.Equal(new Rectangle(30, 40, 640, 365), form.Bounds);
        Assert.Equal("http://a.example/", form.m_WebView.Url);
        Assert.Equal("http://a.example/", Address.Text);
    }

    [Fact]
    public void EnterAndReloadLoadTheTypedAddressAndBackForwardWalkTheHistory()
    {
        Address.Text = "http://b.example/";
        PressEnter();
        Assert.Equal("http://b.example/", form.m_WebView.Url);
        Address.Text = "http://c.example/";
        Button("btnReset").PerformClick();
        Assert.Equal("http://c.example/", form.m_WebView.Url);

        // After the two loads the history is a, b, c: two Backs reach a, and Forward returns to b.
        Button("btnBack").PerformClick();
        Assert.Equal("http://b.example/", Address.Text);
        Button("btnBack").PerformClick();
        Assert.Equal("http://a.example/", Address.Text);
        Button("btnForward").PerformClick();
        Assert.Equal("http://b.example/", form.m_WebView.Url);
        // The buttons take the history's state as it was before the last step.
        Assert.False(Button("btnBack").Enabled);
        Assert.True(Button("btnForward").Enabled);
    }

    [Fact]
    public void CopySendsTheCopyCommandToTheView()
    {
        form.m_WebView.LoadHtml("<html><body>selected words</body></html>");
        var view = (TextBox)form.PictureBox1().Controls[0];
        view.SelectAll();
        Clipboard.Clear();
        form.MenuCopyClick(null, EventArgs.Empty);
        Assert.Equal("selected words", Clipboard.GetText());
    }

    [Fact]
    public void ResizingMovesThePageAreaAndThePinBox()
    {
        form.Height = 465;
        var area = form.PictureBox1();
        // With a 465 height, the page area must fill what is left below its top after a 60 margin
        // and the pin box.
        Assert.Equal(form.Height - area.Top - 60 - form.chkPin.Height, area.Height);
        Assert.Equal(area.Bottom + 20, form.chkPin.Top);
    }

    [Fact]
    public void ClosingRaisesExtClose()
    {
        bool closed = false;
        form.ExtClose += () => closed = true;
        form.Close();
        Assert.True(closed);
    }
}

/// <summary>
/// Reads the non-public PictureBox1 property declared on frmWinForm itself, for tests that need the
/// page area.
/// </summary>
static class FormParts
{
    public static PictureBox PictureBox1(this frmWinForm form) =>
        (PictureBox)typeof(frmWinForm).GetProperty("PictureBox1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
}
