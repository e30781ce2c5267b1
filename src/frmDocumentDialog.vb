Imports Microsoft.Win32

''' <summary>
''' The Add and Select dialogs of the Documents group. Add copies the chosen source document into
''' the desktop's "OQ &lt;folder&gt;" folder as "&lt;Prefix&gt;-&lt;Title&gt;.&lt;ext&gt;"; Select
''' only names the replacement document. Both leave their answer under
''' HKCU\Software\Opti-Q\Application\Paths\Temp, where the ribbon handlers read it back.
''' </summary>
Public Class frmDocumentDialog
    Private ReadOnly _folder As String
    Private ReadOnly _add As Boolean
    Private ReadOnly _desktopPath As String

    Protected Sub New(ByVal folder As String, ByVal add As Boolean)
        InitializeComponent()
        _folder = folder
        _add = add
        _desktopPath = Commons.f_ReadStringOption("Path", "", "Software\Opti-Q\Desktop")
        Me.Text = If(add, "Add", "Replace") & " OPTi-Q" & Chr(153) & " " & folder
        lblPrefix.Visible = add
        txtPrefix.Visible = add
        lblTitle.Visible = add
        txtTitle.Visible = add
        OpenFileDialog1.InitialDirectory = _desktopPath & "\OQ Templates\" & folder
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtSource.Text = OpenFileDialog1.FileName
        End If
    End Sub

    ''' <summary>
    ''' An empty field keeps the dialog open; otherwise the answer is stored and the dialog closes
    ''' with OK.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If txtSource.Text = "" Or (_add And (txtPrefix.Text = "" Or txtTitle.Text = "")) Then
            MsgBox("Please fill in every field.", MsgBoxStyle.Exclamation, "OPTi-Q" & Chr(153) & " Information")
            Exit Sub
        End If
        Dim temp As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Opti-Q\Application\Paths\Temp")
        If _add Then
            ' Relative to the desktop folder with a leading backslash, the form the Update,
            ' Archive and Delete handlers prepend the desktop Path to.
            Dim target As String = "\OQ " & _folder & "\" & txtPrefix.Text & "-" & txtTitle.Text & IO.Path.GetExtension(txtSource.Text)
            IO.File.Copy(txtSource.Text, _desktopPath & target)
            temp.SetValue("Targetx", target)
            temp.SetValue("Prefix", txtPrefix.Text)
            temp.SetValue("DocTitle", txtTitle.Text)
        Else
            temp.SetValue("Source", txtSource.Text)
        End If
        temp.Close()
        DialogResult = DialogResult.OK
    End Sub
End Class
