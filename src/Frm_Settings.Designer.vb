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
    Me.Button9 = New System.Windows.Forms.Button
    Me.Button5 = New System.Windows.Forms.Button
    Me.Button4 = New System.Windows.Forms.Button
    Me.Button3 = New System.Windows.Forms.Button
    Me.Button2 = New System.Windows.Forms.Button
    Me.Button1 = New System.Windows.Forms.Button
    Me.TextBox3 = New System.Windows.Forms.TextBox
    Me.TextBox2 = New System.Windows.Forms.TextBox
    Me.TextBox1 = New System.Windows.Forms.TextBox
    Me.Label3 = New System.Windows.Forms.Label
    Me.Label2 = New System.Windows.Forms.Label
    Me.Label1 = New System.Windows.Forms.Label
    Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
    Me.GroupBox2 = New System.Windows.Forms.GroupBox
    Me.Label7 = New System.Windows.Forms.Label
    Me.GroupBox1.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'GroupBox1
    '
    Me.GroupBox1.Controls.Add(Me.Button9)
    Me.GroupBox1.Controls.Add(Me.Button5)
    Me.GroupBox1.Controls.Add(Me.Button4)
    Me.GroupBox1.Controls.Add(Me.Button3)
    Me.GroupBox1.Controls.Add(Me.Button2)
    Me.GroupBox1.Controls.Add(Me.Button1)
    Me.GroupBox1.Controls.Add(Me.TextBox3)
    Me.GroupBox1.Controls.Add(Me.TextBox2)
    Me.GroupBox1.Controls.Add(Me.TextBox1)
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
    'Button9
    '
    Me.Button9.Location = New System.Drawing.Point(217, 113)
    Me.Button9.Name = "Button9"
    Me.Button9.Size = New System.Drawing.Size(110, 23)
    Me.Button9.TabIndex = 20
    Me.Button9.Text = "Close/Cancel"
    Me.Button9.UseVisualStyleBackColor = True
    '
    'Button5
    '
    Me.Button5.Image = CType(resources.GetObject("Button5.Image"), System.Drawing.Image)
    Me.Button5.Location = New System.Drawing.Point(565, 84)
    Me.Button5.Name = "Button5"
    Me.Button5.Size = New System.Drawing.Size(32, 25)
    Me.Button5.TabIndex = 16
    Me.Button5.UseVisualStyleBackColor = True
    '
    'Button4
    '
    Me.Button4.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
    Me.Button4.Location = New System.Drawing.Point(565, 53)
    Me.Button4.Name = "Button4"
    Me.Button4.Size = New System.Drawing.Size(32, 25)
    Me.Button4.TabIndex = 15
    Me.Button4.UseVisualStyleBackColor = True
    '
    'Button3
    '
    Me.Button3.Image = CType(resources.GetObject("Button3.Image"), System.Drawing.Image)
    Me.Button3.Location = New System.Drawing.Point(565, 22)
    Me.Button3.Name = "Button3"
    Me.Button3.Size = New System.Drawing.Size(32, 25)
    Me.Button3.TabIndex = 14
    Me.Button3.UseVisualStyleBackColor = True
    '
    'Button2
    '
    Me.Button2.Location = New System.Drawing.Point(333, 113)
    Me.Button2.Name = "Button2"
    Me.Button2.Size = New System.Drawing.Size(110, 23)
    Me.Button2.TabIndex = 13
    Me.Button2.Text = "Reset to Defaults"
    Me.Button2.UseVisualStyleBackColor = True
    '
    'Button1
    '
    Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Button1.Location = New System.Drawing.Point(449, 113)
    Me.Button1.Name = "Button1"
    Me.Button1.Size = New System.Drawing.Size(110, 23)
    Me.Button1.TabIndex = 12
    Me.Button1.Text = "Update Changes"
    Me.Button1.UseVisualStyleBackColor = True
    '
    'TextBox3
    '
    Me.TextBox3.Location = New System.Drawing.Point(172, 87)
    Me.TextBox3.Name = "TextBox3"
    Me.TextBox3.Size = New System.Drawing.Size(387, 20)
    Me.TextBox3.TabIndex = 8
    '
    'TextBox2
    '
    Me.TextBox2.Location = New System.Drawing.Point(172, 56)
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.Size = New System.Drawing.Size(387, 20)
    Me.TextBox2.TabIndex = 7
    '
    'TextBox1
    '
    Me.TextBox1.Location = New System.Drawing.Point(172, 25)
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Size = New System.Drawing.Size(387, 20)
    Me.TextBox1.TabIndex = 6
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
    Me.GroupBox2.Controls.Add(Me.Label7)
    Me.GroupBox2.Location = New System.Drawing.Point(12, 14)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(609, 54)
    Me.GroupBox2.TabIndex = 1
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Guidance"
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Location = New System.Drawing.Point(6, 16)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(57, 13)
    Me.Label7.TabIndex = 0
    Me.Label7.Text = "Label Text"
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
  Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
  Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
  Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Button2 As System.Windows.Forms.Button
  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents Button3 As System.Windows.Forms.Button
  Friend WithEvents Button5 As System.Windows.Forms.Button
  Friend WithEvents Button4 As System.Windows.Forms.Button
  Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
  Friend WithEvents Button9 As System.Windows.Forms.Button
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents Label7 As System.Windows.Forms.Label
End Class
