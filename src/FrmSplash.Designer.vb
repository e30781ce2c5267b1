<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSplash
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSplash))
        Me.btnContinue = New System.Windows.Forms.Button()
        Me.chkShowSplash = New System.Windows.Forms.CheckBox()
        Me.btnPurchase = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.panelSplash = New System.Windows.Forms.Panel()
        Me.lblSplashVersion = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.lblSplashCopyright = New System.Windows.Forms.Label()
        Me.lblSplashBody = New System.Windows.Forms.Label()
        Me.lblSplashTitle = New System.Windows.Forms.Label()
        Me.picSplashTitle = New System.Windows.Forms.PictureBox()
        Me.tipHelp = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipPurchase = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipContinue = New System.Windows.Forms.ToolTip(Me.components)
        Me.tipShowSplash = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpLicense = New System.Windows.Forms.GroupBox()
        Me.lblLicenseStatus = New System.Windows.Forms.Label()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.btnEnter = New System.Windows.Forms.Button()
        Me.tipEnter = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelSplash.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSplashTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLicense.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnContinue
        '
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnContinue.Location = New System.Drawing.Point(193, 451)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(76, 24)
        Me.btnContinue.TabIndex = 4
        Me.btnContinue.Text = "Continue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'chkShowSplash
        '
        Me.chkShowSplash.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkShowSplash.AutoSize = True
        Me.chkShowSplash.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkShowSplash.Location = New System.Drawing.Point(350, 451)
        Me.chkShowSplash.Name = "chkShowSplash"
        Me.chkShowSplash.Size = New System.Drawing.Size(136, 17)
        Me.chkShowSplash.TabIndex = 1
        Me.chkShowSplash.Text = "Show splash on startup"
        Me.chkShowSplash.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkShowSplash.UseVisualStyleBackColor = True
        '
        'btnPurchase
        '
        Me.btnPurchase.Location = New System.Drawing.Point(111, 451)
        Me.btnPurchase.Name = "btnPurchase"
        Me.btnPurchase.Size = New System.Drawing.Size(76, 24)
        Me.btnPurchase.TabIndex = 3
        Me.btnPurchase.Text = "Purchase"
        Me.btnPurchase.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnHelp.Location = New System.Drawing.Point(29, 451)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(76, 24)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "Help"
        Me.btnHelp.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'panelSplash
        '
        Me.panelSplash.BackColor = System.Drawing.Color.White
        Me.panelSplash.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panelSplash.Controls.Add(Me.lblSplashVersion)
        Me.panelSplash.Controls.Add(Me.PictureBox1)
        Me.panelSplash.Controls.Add(Me.lblLanguage)
        Me.panelSplash.Controls.Add(Me.lblSplashCopyright)
        Me.panelSplash.Controls.Add(Me.lblSplashBody)
        Me.panelSplash.Controls.Add(Me.lblSplashTitle)
        Me.panelSplash.Controls.Add(Me.picSplashTitle)
        Me.panelSplash.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelSplash.Location = New System.Drawing.Point(0, 0)
        Me.panelSplash.Name = "panelSplash"
        Me.panelSplash.Size = New System.Drawing.Size(514, 340)
        Me.panelSplash.TabIndex = 9
        '
        'lblSplashVersion
        '
        Me.lblSplashVersion.AutoSize = True
        Me.lblSplashVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashVersion.Location = New System.Drawing.Point(372, 279)
        Me.lblSplashVersion.Name = "lblSplashVersion"
        Me.lblSplashVersion.Size = New System.Drawing.Size(42, 13)
        Me.lblSplashVersion.TabIndex = 3
        Me.lblSplashVersion.Text = "Version"
        Me.lblSplashVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(16, 11)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(480, 320)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'lblLanguage
        '
        Me.lblLanguage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLanguage.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.lblLanguage.Location = New System.Drawing.Point(286, 54)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(158, 13)
        Me.lblLanguage.TabIndex = 11
        Me.lblLanguage.Text = "VC/LANG"
        Me.lblLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblLanguage.Visible = False
        '
        'lblSplashCopyright
        '
        Me.lblSplashCopyright.AutoSize = True
        Me.lblSplashCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashCopyright.Location = New System.Drawing.Point(121, 79)
        Me.lblSplashCopyright.Name = "lblSplashCopyright"
        Me.lblSplashCopyright.Size = New System.Drawing.Size(51, 13)
        Me.lblSplashCopyright.TabIndex = 4
        Me.lblSplashCopyright.Text = "Copyright"
        Me.lblSplashCopyright.Visible = False
        '
        'lblSplashBody
        '
        Me.lblSplashBody.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashBody.ForeColor = System.Drawing.Color.DarkRed
        Me.lblSplashBody.Location = New System.Drawing.Point(12, 101)
        Me.lblSplashBody.Name = "lblSplashBody"
        Me.lblSplashBody.Size = New System.Drawing.Size(432, 121)
        Me.lblSplashBody.TabIndex = 2
        Me.lblSplashBody.Text = "Body"
        Me.lblSplashBody.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblSplashBody.Visible = False
        '
        'lblSplashTitle
        '
        Me.lblSplashTitle.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblSplashTitle.AutoSize = True
        Me.lblSplashTitle.Font = New System.Drawing.Font("Arial Narrow", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSplashTitle.ForeColor = System.Drawing.Color.DarkRed
        Me.lblSplashTitle.Location = New System.Drawing.Point(144, 71)
        Me.lblSplashTitle.Name = "lblSplashTitle"
        Me.lblSplashTitle.Size = New System.Drawing.Size(71, 37)
        Me.lblSplashTitle.TabIndex = 1
        Me.lblSplashTitle.Text = "Title"
        Me.lblSplashTitle.Visible = False
        '
        'picSplashTitle
        '
        Me.picSplashTitle.Image = CType(resources.GetObject("picSplashTitle.Image"), System.Drawing.Image)
        Me.picSplashTitle.Location = New System.Drawing.Point(11, 13)
        Me.picSplashTitle.Name = "picSplashTitle"
        Me.picSplashTitle.Size = New System.Drawing.Size(99, 72)
        Me.picSplashTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picSplashTitle.TabIndex = 0
        Me.picSplashTitle.TabStop = False
        Me.picSplashTitle.Visible = False
        '
        'tipHelp
        '
        '
        'tipPurchase
        '
        '
        'tipContinue
        '
        '
        'tipShowSplash
        '
        '
        'grpLicense
        '
        Me.grpLicense.Controls.Add(Me.lblLicenseStatus)
        Me.grpLicense.Controls.Add(Me.txtLicense)
        Me.grpLicense.Controls.Add(Me.btnEnter)
        Me.grpLicense.Location = New System.Drawing.Point(12, 346)
        Me.grpLicense.Name = "grpLicense"
        Me.grpLicense.Size = New System.Drawing.Size(490, 99)
        Me.grpLicense.TabIndex = 10
        Me.grpLicense.TabStop = False
        Me.grpLicense.Text = "License Status"
        '
        'lblLicenseStatus
        '
        Me.lblLicenseStatus.BackColor = System.Drawing.Color.White
        Me.lblLicenseStatus.Location = New System.Drawing.Point(15, 21)
        Me.lblLicenseStatus.Name = "lblLicenseStatus"
        Me.lblLicenseStatus.Padding = New System.Windows.Forms.Padding(5, 3, 5, 3)
        Me.lblLicenseStatus.Size = New System.Drawing.Size(459, 36)
        Me.lblLicenseStatus.TabIndex = 3
        Me.lblLicenseStatus.Text = "License status"
        Me.lblLicenseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(62, 66)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(247, 20)
        Me.txtLicense.TabIndex = 1
        '
        'btnEnter
        '
        Me.btnEnter.Location = New System.Drawing.Point(315, 63)
        Me.btnEnter.Name = "btnEnter"
        Me.btnEnter.Size = New System.Drawing.Size(88, 24)
        Me.btnEnter.TabIndex = 2
        Me.btnEnter.Text = "Enter"
        Me.btnEnter.UseVisualStyleBackColor = True
        '
        'tipEnter
        '
        '
        'FrmSplash
        '
        Me.AcceptButton = Me.btnContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(514, 484)
        Me.Controls.Add(Me.grpLicense)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnPurchase)
        Me.Controls.Add(Me.chkShowSplash)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.panelSplash)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSplash"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Caption"
        Me.panelSplash.ResumeLayout(False)
        Me.panelSplash.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSplashTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLicense.ResumeLayout(False)
        Me.grpLicense.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents chkShowSplash As System.Windows.Forms.CheckBox
    Friend WithEvents btnPurchase As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents panelSplash As System.Windows.Forms.Panel
    Friend WithEvents picSplashTitle As System.Windows.Forms.PictureBox
    Friend WithEvents lblSplashBody As System.Windows.Forms.Label
    Friend WithEvents lblSplashTitle As System.Windows.Forms.Label
    Friend WithEvents lblSplashVersion As System.Windows.Forms.Label
    Friend WithEvents lblSplashCopyright As System.Windows.Forms.Label
    Friend WithEvents tipHelp As System.Windows.Forms.ToolTip
    Friend WithEvents tipPurchase As System.Windows.Forms.ToolTip
    Friend WithEvents tipContinue As System.Windows.Forms.ToolTip
    Friend WithEvents tipShowSplash As System.Windows.Forms.ToolTip
    Friend WithEvents grpLicense As System.Windows.Forms.GroupBox
    Friend WithEvents lblLicenseStatus As System.Windows.Forms.Label
    Friend WithEvents txtLicense As System.Windows.Forms.TextBox
    Friend WithEvents btnEnter As System.Windows.Forms.Button
    Friend WithEvents tipEnter As System.Windows.Forms.ToolTip
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
