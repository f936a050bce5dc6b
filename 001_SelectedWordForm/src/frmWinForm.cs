/*
 * Shows a web page inside a Windows form that has back, forward and reload buttons and an address
 * box. FormService is the entry point: it builds the form, sets its size, position and start URL,
 * and shows it owned by an outside window handle. When the form loads, the web view is created
 * inside the picture box's native window, and handlers are attached for navigation, the context
 * menu and mouse entry. Each control property's setter moves its handler from the old control to
 * the new one, so the assignments in InitializeComponent are what connect the buttons and the
 * address box. Closing the form raises ExtClose.
 */
using Microsoft.CSharp;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SelectedWordForm
{
    /// <summary>
    /// Child controls are reached through the properties near the end of the class, not through the
    /// backing fields, so event wiring happens when a control is assigned.
    /// </summary>
    [DesignerGenerated]
    public class frmWinForm : Form
    {
        /// <summary>
        /// Container for designer components; Dispose disposes it only when it is non-null.
        /// </summary>
        private global::System.ComponentModel.IContainer components;

        [AccessedThroughProperty("PictureBox1")]
        private global::System.Windows.Forms.PictureBox _PictureBox1;

        [AccessedThroughProperty("chkPin")]
        private global::System.Windows.Forms.CheckBox _chkPin;

        [AccessedThroughProperty("btnReset")]
        private global::GaryPerkin.UserControls.Buttons.RoundButton _btnReset;

        [AccessedThroughProperty("btnForward")]
        private global::GaryPerkin.UserControls.Buttons.RoundButton _btnForward;

        [AccessedThroughProperty("btnBack")]
        private global::GaryPerkin.UserControls.Buttons.RoundButton _btnBack;

        [AccessedThroughProperty("m_txtURL")]
        private global::System.Windows.Forms.TextBox _m_txtURL;

        /// <summary>
        /// Created in the constructor but given a native window only in frmWinForm_Load, so
        /// FormService can set its Url before the form is shown.
        /// </summary>
        public global::EO.WebBrowser.WebView m_WebView;

        /// <summary>
        /// Win32 call that places and sizes a window in screen pixels; FormService uses it on the
        /// form's handle after showing it.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "MoveWindow")]
        public extern static bool MoveWindow(System.IntPtr hWnd, int x, int y, int nWidth, int nHeight, bool bRepaint);

        /// <summary>
        /// The form's own handlers are attached first, then InitializeComponent assigns the
        /// controls, whose property setters attach the button and key handlers.
        /// </summary>
        public frmWinForm()
        {
            this.FormClosed += new FormClosedEventHandler(this.frmWinForm_FormClosed);
            this.Load += new EventHandler(this.frmWinForm_Load);
            this.MouseEnter += new EventHandler(this.frmWinForm_MouseEnter);
            this.SizeChanged += new EventHandler(this.frmWinForm_SizeChanged);
            this.MouseLeave += new EventHandler(this.frmWinForm_MouseLeave);
            this.m_WebView = new global::EO.WebBrowser.WebView();
            this.InitializeComponent();
        }

        [DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            // base.Dispose sits in the finally block, so it still runs if disposing the container
            // throws.
            try
            {
                if (disposing && this.components != null)
                    this.components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Designer layout: the picture box is anchored to the top, left and right, and
        /// frmWinForm_SizeChanged sets its height.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWinForm));
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.chkPin = new System.Windows.Forms.CheckBox();
            this.btnReset = new global::GaryPerkin.UserControls.Buttons.RoundButton();
            this.btnForward = new global::GaryPerkin.UserControls.Buttons.RoundButton();
            this.btnBack = new global::GaryPerkin.UserControls.Buttons.RoundButton();
            this.m_txtURL = new System.Windows.Forms.TextBox();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // PictureBox1
            // 
            this.PictureBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.PictureBox1.Location = new System.Drawing.Point(-1, 44);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(628, 227);
            this.PictureBox1.TabIndex = 0;
            this.PictureBox1.TabStop = false;
            // 
            // chkPin
            // 
            this.chkPin.AutoSize = true;
            this.chkPin.Location = new System.Drawing.Point(28, 292);
            this.chkPin.Name = "chkPin";
            this.chkPin.Size = new System.Drawing.Size(41, 17);
            this.chkPin.TabIndex = 1;
            this.chkPin.Text = "Pin";
            this.chkPin.UseVisualStyleBackColor = true;
            // 
            // btnReset
            // 
            this.btnReset.Location = new System.Drawing.Point(51, 13);
            this.btnReset.Name = "btnReset";
            this.btnReset.RecessDepth = 0;
            this.btnReset.Size = new System.Drawing.Size(20, 20);
            this.btnReset.TabIndex = 16;
            this.btnReset.Text = null;
            this.btnReset.UseVisualStyleBackColor = true;
            // 
            // btnForward
            // 
            this.btnForward.Location = new System.Drawing.Point(27, 13);
            this.btnForward.Name = "btnForward";
            this.btnForward.RecessDepth = 0;
            this.btnForward.Size = new System.Drawing.Size(20, 20);
            this.btnForward.TabIndex = 15;
            this.btnForward.Text = ">";
            this.btnForward.UseVisualStyleBackColor = true;
            // 
            // btnBack
            // 
            this.btnBack.Location = new System.Drawing.Point(5, 13);
            this.btnBack.Name = "btnBack";
            this.btnBack.RecessDepth = 0;
            this.btnBack.Size = new System.Drawing.Size(20, 20);
            this.btnBack.TabIndex = 14;
            this.btnBack.Text = "<";
            this.btnBack.UseVisualStyleBackColor = true;
            // 
            // m_txtURL
            // 
            this.m_txtURL.Location = new System.Drawing.Point(95, 18);
            this.m_txtURL.Name = "m_txtURL";
            this.m_txtURL.Size = new System.Drawing.Size(492, 20);
            this.m_txtURL.TabIndex = 13;
            // 
            // frmWinForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(629, 325);
            this.Controls.Add(this.btnReset);
            this.Controls.Add(this.btnForward);
            this.Controls.Add(this.btnBack);
            this.Controls.Add(this.m_txtURL);
            this.Controls.Add(this.chkPin);
            this.Controls.Add(this.PictureBox1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "frmWinForm";
            this.Text = "References";
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        internal virtual global::System.Windows.Forms.PictureBox PictureBox1
        {
            get
            {
                return this._PictureBox1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._PictureBox1 = value;
            }
        }

        /// <summary>
        /// No handler is attached here; frmWinForm_SizeChanged reads its height and moves it below
        /// the picture box.
        /// </summary>
        public virtual global::System.Windows.Forms.CheckBox chkPin
        {
            get
            {
                return this._chkPin;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._chkPin = value;
            }
        }

        internal virtual global::GaryPerkin.UserControls.Buttons.RoundButton btnReset
        {
            get
            {
                return this._btnReset;
            }
            // Synchronized locks on the form instance. Delegates with the same target and method
            // compare equal, so the -= on the old button removes the handler that an earlier
            // assignment added.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                // The reset button is wired to btnRefresh_Click, which reloads the address typed
                // in m_txtURL.
                EventHandler value2 = new EventHandler(this.btnRefresh_Click);
                GaryPerkin.UserControls.Buttons.RoundButton button = this._btnReset;
                if (button != null)
                    button.Click -= value2;
                this._btnReset = value;
                button = this._btnReset;
                if (button != null)
                    button.Click += value2;
            }
        }

        internal virtual global::GaryPerkin.UserControls.Buttons.RoundButton btnForward
        {
            get
            {
                return this._btnForward;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler value2 = new EventHandler(this.btnForward_Click);
                GaryPerkin.UserControls.Buttons.RoundButton button = this._btnForward;
                if (button != null)
                    button.Click -= value2;
                this._btnForward = value;
                button = this._btnForward;
                if (button != null)
                    button.Click += value2;
            }
        }

        internal virtual global::GaryPerkin.UserControls.Buttons.RoundButton btnBack
        {
            get
            {
                return this._btnBack;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                EventHandler value2 = new EventHandler(this.btnBack_Click);
                GaryPerkin.UserControls.Buttons.RoundButton button = this._btnBack;
                if (button != null)
                    button.Click -= value2;
                this._btnBack = value;
                button = this._btnBack;
                if (button != null)
                    button.Click += value2;
            }
        }

        internal virtual global::System.Windows.Forms.TextBox m_txtURL
        {
            get
            {
                return this._m_txtURL;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                KeyPressEventHandler value2 = new KeyPressEventHandler(this.m_txtURL_KeyPress);
                TextBox textBox = this._m_txtURL;
                if (textBox != null)
                    textBox.KeyPress -= value2;
                this._m_txtURL = value;
                textBox = this._m_txtURL;
                if (textBox != null)
                    textBox.KeyPress += value2;
            }
        }

        /// <summary>
        /// Raised with no arguments after the form has closed, so listeners can react to the window
        /// going away.
        /// </summary>
        public event ExtCloseEventHandler ExtClose;

        public delegate void ExtCloseEventHandler();

        private void frmWinForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Reading the event into a local first means a subscriber removed during the call
            // cannot leave a null to invoke.
            ExtCloseEventHandler extCloseEvent = this.ExtClose;
            if (extCloseEvent != null)
                extCloseEvent();
        }

        private void frmWinForm_Load(object sender, EventArgs e)
        {
            // Reading Handle creates the picture box's window if it does not exist yet, and the
            // view is created as a child of it.
            this.m_WebView.Create(this.PictureBox1.Handle);
            this.m_WebView.BeforeNavigate += new EO.WebBrowser.BeforeNavigateHandler(this.m_WebView_BeforeNavigate);
            this.m_WebView.BeforeContextMenu += new EO.WebBrowser.BeforeContextMenuHandler(this.m_WebView_BeforeContextMenu);
            this.m_WebView.MouseEnter += new EventHandler(this.m_WebView_MouseEnter);
        }

        private void frmWinForm_MouseEnter(object sender, EventArgs e)
        {
            // Gives the web view keyboard focus as soon as the pointer enters the form, with no
            // click needed.
            this.m_WebView.SetFocus();
        }

        private void frmWinForm_SizeChanged(object sender, EventArgs e)
        {
            // The picture box fills the height left after its top offset, a 60-pixel margin and
            // the checkbox; for example, Height 400, Y 44 and a checkbox 17 high give 400-44-60-17
            // = 279. checked arithmetic throws on integer overflow.
            this.PictureBox1.Height = checked(this.Height - this.PictureBox1.Location.Y - 60 - this.chkPin.Height);
            // The checkbox sits 20 pixels under the picture box; in the example above its Y is
            // 44+279+20 = 343.
            this.chkPin.Location = new System.Drawing.Point(this.chkPin.Location.X, checked(this.PictureBox1.Location.Y + this.PictureBox1.Height + 20));
        }

        private void frmWinForm_MouseLeave(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// The view raises this event outside the form's own handlers, so the address box is
        /// updated through Invoke on the UI thread. Any exception is caught and discarded, so
        /// navigation goes on.
        /// </summary>
        private void m_WebView_BeforeNavigate(object sender, EO.WebBrowser.BeforeNavigateEventArgs e)
        {
            try
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    this.m_txtURL.Text = e.NewUrl;
                }));
            }
            catch (Exception ex)
            {
                // Visual Basic runtime calls that set and then clear the Err state for the caught
                // exception.
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        private void m_WebView_MouseEnter(object sender, EventArgs e)
        {
            m_WebView.SetFocus();
        }

        /// <summary>
        /// Replaces the view's built-in menu: its items are cleared, and a WinForms menu holding
        /// Copy and a separator is shown at the reported point, relative to the picture box.
        /// </summary>
        private void m_WebView_BeforeContextMenu(object sender, EO.WebBrowser.BeforeContextMenuEventArgs e)
        {
            EO.WebBrowser.WebView WV = (EO.WebBrowser.WebView)sender;
            e.Menu.Items.Clear();
            ContextMenu defaultMenu = new ContextMenu();
            MenuItem ItemCopy = new MenuItem();
            ItemCopy.Text = "Copy";
            ItemCopy.Click += MenuCopyClick;
            defaultMenu.MenuItems.Add(ItemCopy);
            AddMenuItemSeparator(defaultMenu);
            defaultMenu.Show(this.PictureBox1, new Point(e.MenuInfo.X, e.MenuInfo.Y));
        }

        public void MenuCopyClick(object sender, EventArgs e)
        {
            // Passes a fixed command code to the view's ExecCommand.
            this.m_WebView.ExecCommand(113);
        }

        private void btnRefresh_Click(object sender, EventArgs e)
        {
            // Button states are set from the history as it stands before this navigation.
            StartNewURL();
            // Assigning Url makes the view load whatever is typed in the address box.
            m_WebView.Url = m_txtURL.Text;
        }

        private void btnForward_Click(object sender, EventArgs e)
        {
            StartNewURL();
            m_WebView.GoForward();
            // Copies the view's Url back into the address box after the move through history.
            m_txtURL.Text = m_WebView.Url;
        }

        private void btnBack_Click(object sender, EventArgs e)
        {
            StartNewURL();
            m_WebView.GoBack();
            m_txtURL.Text = m_WebView.Url;
        }

        private void m_txtURL_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Character 13 is the Enter key, so pressing Enter in the address box acts like the
            // reset button.
            if (e.KeyChar == Convert.ToChar(13))
                btnRefresh_Click(null, null);
        }

        public void AddMenuItemSeparator(ContextMenu menu)
        {
            MenuItem itemSeparator = new MenuItem();
            // In WinForms, a MenuItem whose text is a single hyphen is drawn as a separator line.
            itemSeparator.Text = "-";
            menu.MenuItems.Add(itemSeparator);
        }

        /// <summary>
        /// Enables back and forward from the view's CanGoBack and CanGoForward, marshalled through
        /// Invoke; any exception is swallowed the same way as in m_WebView_BeforeNavigate.
        /// </summary>
        private void StartNewURL()
        {
            try
            {
                this.Invoke(new MethodInvoker(() =>
                {
                    this.btnBack.Enabled = this.m_WebView.CanGoBack;
                    this.btnForward.Enabled = this.m_WebView.CanGoForward;
                }));
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Exception ex2 = ex;
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
        /// Returns the shown form as object. Size, location and start URL are set before Show, and
        /// Show uses a NativeWindow wrapped around Owner1 as the owner, which ties the form to that
        /// outside window.
        /// </summary>
        public static object FormService(int LeftPos, int TopPos, int WidthForm, int HeightForm, string URL, System.IntPtr Owner1)
        {
            frmWinForm newForm = new frmWinForm();
            newForm.Width = WidthForm;
            newForm.Height = HeightForm;
            newForm.Location = new System.Drawing.Point(LeftPos, TopPos);
            newForm.m_WebView.Url = URL;

            System.Windows.Forms.NativeWindow newowner = new System.Windows.Forms.NativeWindow();
            newowner.AssignHandle(Owner1);
            newForm.PictureBox1.Focus();
            newForm.Show(newowner);
            // After showing, the same bounds are applied again through Win32 on the form's handle.
            MoveWindow(newForm.Handle, LeftPos, TopPos, WidthForm, HeightForm, true);

            return newForm;
        }
    }
}
