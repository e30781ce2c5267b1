<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_settings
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_settings))
    Me.GroupBox1 = New System.Windows.Forms.GroupBox
    Me.CloseButton = New System.Windows.Forms.Button
    Me.OrganisationBrowseButton = New System.Windows.Forms.Button
    Me.PolicyBrowseButton = New System.Windows.Forms.Button
    Me.ManualBrowseButton = New System.Windows.Forms.Button
    Me.ResetButton = New System.Windows.Forms.Button
    Me.UpdateButton = New System.Windows.Forms.Button
    Me.OrganisationPath = New System.Windows.Forms.TextBox
    Me.PolicyPath = New System.Windows.Forms.TextBox
    Me.ManualPath = New System.Windows.Forms.TextBox
    Me.Label3 = New System.Windows.Forms.Label
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
    Me.GroupBox2 = New System.Windows.Forms.GroupBox
    Me.GuidanceLabel = New System.Windows.Forms.Label
    Me.GroupBox1.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.CloseButton)
    Me.GroupBox1.Controls.Add(Me.OrganisationBrowseButton)
    Me.GroupBox1.Controls.Add(Me.PolicyBrowseButton)
    Me.GroupBox1.Controls.Add(Me.ManualBrowseButton)
    Me.GroupBox1.Controls.Add(Me.ResetButton)
    Me.GroupBox1.Controls.Add(Me.UpdateButton)
    Me.GroupBox1.Controls.Add(Me.OrganisationPath)
    Me.GroupBox1.Controls.Add(Me.PolicyPath)
    Me.GroupBox1.Controls.Add(Me.ManualPath)
    Me.GroupBox1.Controls.Add(Me.Label3)
    Me.GroupBox1.Controls.Add(Me.Label2)
    Me.GroupBox1.Controls.Add(Me.Label1)
    Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.GroupBox1.Location = New System.Drawing.Point(13, 74)
    Me.GroupBox1.Name = "GroupBox1"
    Me.GroupBox1.Size = New System.Drawing.Size(610, 148)
    Me.GroupBox1.TabIndex = 0
    Me.GroupBox1.TabStop = False
    Me.GroupBox1.Text = "Current Document Locations"
    '
    'CloseButton
    '
    Me.CloseButton.Location = New System.Drawing.Point(217, 113)
    Me.CloseButton.Name = "CloseButton"
    Me.CloseButton.Size = New System.Drawing.Size(110, 23)
    Me.CloseButton.TabIndex = 20
    Me.CloseButton.Text = "Close/Cancel"
    Me.CloseButton.UseVisualStyleBackColor = True
    '
    'OrganisationBrowseButton
    '
    Me.OrganisationBrowseButton.Image = CType(resources.GetObject("OrganisationBrowseButton.Image"), System.Drawing.Image)
    Me.OrganisationBrowseButton.Location = New System.Drawing.Point(565, 84)
    Me.OrganisationBrowseButton.Name = "OrganisationBrowseButton"
    Me.OrganisationBrowseButton.Size = New System.Drawing.Size(32, 25)
    Me.OrganisationBrowseButton.TabIndex = 16
    Me.OrganisationBrowseButton.UseVisualStyleBackColor = True
    '
    'PolicyBrowseButton
    '
    Me.PolicyBrowseButton.Image = CType(resources.GetObject("PolicyBrowseButton.Image"), System.Drawing.Image)
    Me.PolicyBrowseButton.Location = New System.Drawing.Point(565, 53)
    Me.PolicyBrowseButton.Name = "PolicyBrowseButton"
    Me.PolicyBrowseButton.Size = New System.Drawing.Size(32, 25)
    Me.PolicyBrowseButton.TabIndex = 15
    Me.PolicyBrowseButton.UseVisualStyleBackColor = True
    '
    'ManualBrowseButton
    '
    Me.ManualBrowseButton.Image = CType(resources.GetObject("ManualBrowseButton.Image"), System.Drawing.Image)
    Me.ManualBrowseButton.Location = New System.Drawing.Point(565, 22)
    Me.ManualBrowseButton.Name = "ManualBrowseButton"
    Me.ManualBrowseButton.Size = New System.Drawing.Size(32, 25)
    Me.ManualBrowseButton.TabIndex = 14
    Me.ManualBrowseButton.UseVisualStyleBackColor = True
    '
    'ResetButton
    '
    Me.ResetButton.Location = New System.Drawing.Point(333, 113)
    Me.ResetButton.Name = "ResetButton"
    Me.ResetButton.Size = New System.Drawing.Size(110, 23)
    Me.ResetButton.TabIndex = 13
    Me.ResetButton.Text = "Reset to Defaults"
    Me.ResetButton.UseVisualStyleBackColor = True
    '
    'UpdateButton
    '
    Me.UpdateButton.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.UpdateButton.Location = New System.Drawing.Point(449, 113)
    Me.UpdateButton.Name = "UpdateButton"
    Me.UpdateButton.Size = New System.Drawing.Size(110, 23)
    Me.UpdateButton.TabIndex = 12
    Me.UpdateButton.Text = "Update Changes"
    Me.UpdateButton.UseVisualStyleBackColor = True
    '
    'OrganisationPath
    '
    Me.OrganisationPath.Location = New System.Drawing.Point(172, 87)
    Me.OrganisationPath.Name = "OrganisationPath"
    Me.OrganisationPath.Size = New System.Drawing.Size(387, 20)
    Me.OrganisationPath.TabIndex = 8
    '
    'PolicyPath
    '
    Me.PolicyPath.Location = New System.Drawing.Point(172, 56)
    Me.PolicyPath.Name = "PolicyPath"
    Me.PolicyPath.Size = New System.Drawing.Size(387, 20)
    Me.PolicyPath.TabIndex = 7
    '
    'ManualPath
    '
    Me.ManualPath.Location = New System.Drawing.Point(172, 25)
    Me.ManualPath.Name = "ManualPath"
    Me.ManualPath.Size = New System.Drawing.Size(387, 20)
    Me.ManualPath.TabIndex = 6
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(13, 90)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(101, 13)
    Me.Label3.TabIndex = 2
    Me.Label3.Text = "Quality Organisation"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(13, 59)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(70, 13)
    Me.Label2.TabIndex = 1
    Me.Label2.Text = "Quality Policy"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(13, 28)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(77, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Quality Manual"
    '
    'OpenFileDialog1
    '
    Me.OpenFileDialog1.FileName = "OpenFileDialog1"
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.GuidanceLabel)
    Me.GroupBox2.Location = New System.Drawing.Point(12, 14)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(609, 54)
    Me.GroupBox2.TabIndex = 1
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Guidance"
    '
    'GuidanceLabel
    '
    Me.GuidanceLabel.AutoSize = True
    Me.GuidanceLabel.Location = New System.Drawing.Point(6, 16)
    Me.GuidanceLabel.Name = "GuidanceLabel"
    Me.GuidanceLabel.Size = New System.Drawing.Size(57, 13)
    Me.GuidanceLabel.TabIndex = 0
    Me.GuidanceLabel.Text = "Label Text"
    '
    'frm_settings
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(635, 237)
    Me.Controls.Add(Me.GroupBox2)
    Me.Controls.Add(Me.GroupBox1)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
    Me.Name = "frm_settings"
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.GroupBox1.ResumeLayout(False)
    Me.GroupBox1.PerformLayout()
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox2.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents OrganisationPath As System.Windows.Forms.TextBox
  Friend WithEvents PolicyPath As System.Windows.Forms.TextBox
  Friend WithEvents ManualPath As System.Windows.Forms.TextBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents ResetButton As System.Windows.Forms.Button
  Friend WithEvents UpdateButton As System.Windows.Forms.Button
  Friend WithEvents ManualBrowseButton As System.Windows.Forms.Button
  Friend WithEvents OrganisationBrowseButton As System.Windows.Forms.Button
  Friend WithEvents PolicyBrowseButton As System.Windows.Forms.Button
  Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents CloseButton As System.Windows.Forms.Button
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents GuidanceLabel As System.Windows.Forms.Label
End Class
