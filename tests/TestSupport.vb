Imports Extensibility
Imports Mindjet.MindManager.Interop

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a clean registry and settings, the templates installed where the add-in
''' looks for them, the add-in loaded into the host stand-in as the host loads it, and its
''' commands found and clicked as the host's ribbon does.
''' </summary>
Friend Module TestSupport

    Friend Const Resources As String = "\BrimeVia\OPTi-Q\Opti-Q Data\Resources"

    Friend Sub ResetState()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Opti-Q", False)
        Registry.CurrentUser.DeleteSubKeyTree("Software\Mindjet", False)
        ISO_MAPS.My.MySettings.Default.Reset()
        My.Computer.FileSystem.CopyDirectory(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BrimeVia"), "\BrimeVia", True)
    End Sub

    ''' <summary>A fresh host with the add-in connected; the startup splash is closed with Continue.</summary>
    Friend Function LoadAddIn(Optional ByRef addin As ISO_MAPS.Connect = Nothing) As Application
        Dim app As New Application
        addin = New ISO_MAPS.Connect
        Using New DialogAnswers(Sub(f) CType(f, ISO_MAPS.FrmSplash).btnContinue.PerformClick())
            addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, Nothing)
        End Using
        Return app
    End Function

    Friend Function FindCommand(ByVal app As Application, ByVal name As String) As Command
        Return (From tab In app.Ribbon.Tabs, g In tab.Groups, c In g.GroupControls, x In {c}.Concat(c.Controls)
                Where x.Command IsNot Nothing AndAlso x.Command.Name = name Select x.Command).First()
    End Function

    Friend Function IsEnabled(ByVal command As Command) As Boolean
        Dim enabled, checked As Boolean
        command.QueryState(enabled, checked)
        Return enabled
    End Function

    Friend Function IsChecked(ByVal command As Command) As Boolean
        Dim enabled, checked As Boolean
        command.QueryState(enabled, checked)
        Return checked
    End Function

    ''' <summary>Creates a desktop for the company under a new folder, through the Create command
    ''' and its dialogs, and returns the desktop's folder.</summary>
    Friend Function CreateDesktop(ByVal app As Application, ByVal company As String) As String
        Dim parent As String = NewFolder()
        Using New DialogAnswers(Sub(f)
                                    Dim form As ISO_MAPS.frm_create_desktop = CType(f, ISO_MAPS.frm_create_desktop)
                                    form.CoName.Text = company
                                    form.CreatedBy.Text = "Ann Author"
                                    form.SaveLocationButton.PerformClick()
                                    form.CreateButton.PerformClick()
                                End Sub, DialogAnswers.Folder(parent), DialogAnswers.OK)
            FindCommand(app, "Create").Execute()
        End Using
        Return Path.Combine(parent, "QMS-" & company)
    End Function

    Friend Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "isomaps-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend Function TopicNamed(ByVal doc As Document, ByVal text As String) As Topic
        Return doc.Range(MmRange.mmRangeAllTopics).First(Function(t) t.Text = text)
    End Function

End Module

''' <summary>
''' Answers, in order, the modal dialogs that open while it is alive, as a user would; a dialog
''' with no answer left is cancelled and noted in Unexpected, so that a test fails instead of
''' hanging.
''' </summary>
Friend Class DialogAnswers
    Implements IDisposable
    Private ReadOnly _answers As Queue(Of Action(Of Form))
    Private ReadOnly _answered As New HashSet(Of Form)
    Private WithEvents _timer As New Timer With {.Interval = 50}
    Friend ReadOnly Captions As New List(Of String)
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Unexpected As New List(Of String)

    Friend Sub New(ParamArray answers() As Action(Of Form))
        _answers = New Queue(Of Action(Of Form))(answers)
        _timer.Start()
    End Sub

    Friend Shared ReadOnly Yes As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Yes
    Friend Shared ReadOnly No As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.No
    Friend Shared ReadOnly OK As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.OK
    Friend Shared ReadOnly Cancel As Action(Of Form) = Sub(f) f.DialogResult = DialogResult.Cancel

    ''' <summary>Picks the folder in a folder browser and presses OK.</summary>
    Friend Shared Function Folder(ByVal path As String) As Action(Of Form)
        Return Sub(f)
                   Dim owner = f.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                   CType(owner, FolderBrowserDialog).SelectedPath = path
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>A dialog shown again, once hidden, is answered again.</summary>
    Private Sub Forget(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Form = CType(sender, Form)
        If Not f.Visible Then
            _answered.Remove(f)
            RemoveHandler f.VisibleChanged, AddressOf Forget
        End If
    End Sub

    Private Sub Answer() Handles _timer.Tick
        For Each f As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Reverse()
            If f.Modal AndAlso f.Visible AndAlso Not _answered.Contains(f) Then
                _answered.Add(f)
                AddHandler f.VisibleChanged, AddressOf Forget
                Captions.Add(f.Text)
                Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
                If _answers.Count > 0 Then
                    ' Posted, so that a dialog the answer opens is answered too while it waits.
                    Dim answer As Action(Of Form) = _answers.Dequeue()
                    f.BeginInvoke(New Action(Sub() answer(f)))
                Else
                    Unexpected.Add(f.Text)
                    f.DialogResult = DialogResult.Cancel
                End If
                Return
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Stop()
        Assert.Empty(Unexpected)
    End Sub
End Class
