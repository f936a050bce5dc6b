<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWinForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWinForm))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.m_txtURL = New System.Windows.Forms.TextBox()
        Me.chkTopMost = New System.Windows.Forms.CheckBox()
        Me.chkSyncResize = New System.Windows.Forms.CheckBox()
        Me.btnBack = New GaryPerkin.UserControls.Buttons.RoundButton()
        Me.btnForward = New GaryPerkin.UserControls.Buttons.RoundButton()
        Me.btnReset = New GaryPerkin.UserControls.Buttons.RoundButton()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 43)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(513, 219)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'm_txtURL
        '
        Me.m_txtURL.Location = New System.Drawing.Point(103, 8)
        Me.m_txtURL.Name = "m_txtURL"
        Me.m_txtURL.Size = New System.Drawing.Size(422, 20)
        Me.m_txtURL.TabIndex = 2
        '
        'chkTopMost
        '
        Me.chkTopMost.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkTopMost.AutoSize = True
        Me.chkTopMost.Checked = True
        Me.chkTopMost.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkTopMost.Location = New System.Drawing.Point(13, 269)
        Me.chkTopMost.MinimumSize = New System.Drawing.Size(130, 0)
        Me.chkTopMost.Name = "chkTopMost"
        Me.chkTopMost.Size = New System.Drawing.Size(130, 17)
        Me.chkTopMost.TabIndex = 5
        Me.chkTopMost.Text = "Keep form on the top"
        Me.chkTopMost.UseVisualStyleBackColor = True
        '
        'chkSyncResize
        '
        Me.chkSyncResize.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSyncResize.AutoSize = True
        Me.chkSyncResize.Checked = True
        Me.chkSyncResize.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSyncResize.Location = New System.Drawing.Point(178, 268)
        Me.chkSyncResize.MinimumSize = New System.Drawing.Size(83, 0)
        Me.chkSyncResize.Name = "chkSyncResize"
        Me.chkSyncResize.Size = New System.Drawing.Size(83, 17)
        Me.chkSyncResize.TabIndex = 9
        Me.chkSyncResize.Text = "Sync. resize"
        Me.chkSyncResize.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(13, 8)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.RecessDepth = 0
        Me.btnBack.Size = New System.Drawing.Size(20, 20)
        Me.btnBack.TabIndex = 10
        Me.btnBack.Text = "<"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'btnForward
        '
        Me.btnForward.Location = New System.Drawing.Point(35, 8)
        Me.btnForward.Name = "btnForward"
        Me.btnForward.RecessDepth = 0
        Me.btnForward.Size = New System.Drawing.Size(20, 20)
        Me.btnForward.TabIndex = 11
        Me.btnForward.Text = ">"
        Me.btnForward.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(59, 8)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.RecessDepth = 0
        Me.btnReset.Size = New System.Drawing.Size(20, 20)
        Me.btnReset.TabIndex = 12
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'frmWinForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(537, 290)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnForward)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.chkSyncResize)
        Me.Controls.Add(Me.chkTopMost)
        Me.Controls.Add(Me.m_txtURL)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmWinForm"
        Me.Text = "Form"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents m_txtURL As System.Windows.Forms.TextBox
    Public WithEvents chkTopMost As System.Windows.Forms.CheckBox
    Public WithEvents chkSyncResize As System.Windows.Forms.CheckBox
    Friend WithEvents btnBack As GaryPerkin.UserControls.Buttons.RoundButton
    Friend WithEvents btnForward As GaryPerkin.UserControls.Buttons.RoundButton
    Friend WithEvents btnReset As GaryPerkin.UserControls.Buttons.RoundButton
End Class
