' Stand-in for the host program: it loads the add-in the way the host does (CreateObject on its
' ProgId, then IDTExtensibility2), shows the add-in's ribbon tab as buttons whose state comes from
' each command's UpdateState, the open maps and the active map's topics, and unloads the add-in
' when its window closes.
Imports System.Drawing
Imports System.Windows.Forms
Imports Extensibility
Imports Mindjet.MindManager.Interop

Namespace Host

    Public Module HostProgram

        ''' <summary>The add-in is found, as CreateObject does here, among the assemblies in the
        ''' host's own folder.</summary>
        Public Sub Main()
            System.Windows.Forms.Application.EnableVisualStyles()
            AddHandler System.Windows.Forms.Application.ThreadException, Sub(s, e) MessageBox.Show(e.Exception.ToString, "Add-in error")
            Dim app As New Mindjet.MindManager.Interop.Application
            Dim addin As IDTExtensibility2 = CType(CreateObject("ISO_MAPS.Connect"), IDTExtensibility2)
            Dim custom As System.Array = New Object() {}
            ' OnConnection gets Nothing as AddInInst, whereas a host passes an object for the
            ' add-in instance, and OnAddInsUpdate is never called here.
            For Each start As Action In {Sub() addin.OnConnection(app, ext_ConnectMode.ext_cm_Startup, Nothing, custom),
                                         Sub() addin.OnStartupComplete(custom)}
                Try
                    start()
                Catch ex As Exception
                    MessageBox.Show(ex.ToString, "Add-in error")
                End Try
            Next
            Dim window As New HostForm(app)
            AddHandler window.FormClosed, Sub() Unload(addin, custom)
            System.Windows.Forms.Application.Run(window)
        End Sub

        Private Sub Unload(ByVal addin As IDTExtensibility2, ByVal custom As System.Array)
            Try
                addin.OnBeginShutdown(custom)
                addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, custom)
                Console.WriteLine("Add-in unloaded.")
            Catch ex As Exception
                Console.WriteLine("Unloading the add-in raised: " & ex.ToString)
            End Try
        End Sub
    End Module

    Public Class HostForm
        Inherits Form
        Private ReadOnly _app As Mindjet.MindManager.Interop.Application
        Private ReadOnly _ribbon As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        Private ReadOnly _maps As New ListBox With {.Dock = DockStyle.Fill}
        Private ReadOnly _topics As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        Private ReadOnly _timer As New Timer With {.Interval = 1000}
        Private ReadOnly _buttons As New List(Of KeyValuePair(Of Object, Command))
        Private _shownTree As String = ""

        Public Sub New(ByVal app As Mindjet.MindManager.Interop.Application)
            _app = app
            Text = app.Name & " (host stand-in)"
            Size = New Size(1260, 780)
            Dim save As New Button With {.Text = "Save map", .Dock = DockStyle.Bottom}
            Dim close As New Button With {.Text = "Close map", .Dock = DockStyle.Bottom}
            AddHandler save.Click, Sub() _app.ActiveDocument?.Save()
            AddHandler close.Click, Sub() _app.ActiveDocument?.Close()
            Dim left As New Panel With {.Dock = DockStyle.Left, .Width = 220}
            left.Controls.Add(_maps)
            left.Controls.Add(save)
            left.Controls.Add(close)
            Controls.Add(_topics)
            Controls.Add(left)
            Controls.Add(_ribbon)
            ' The buttons come from the tabs and groups the add-in has added before this window is
            ' built; a tab or group added later is not shown, unlike in the host's live ribbon.
            For Each tab As RibbonTab In app.Ribbon.Tabs
                _ribbon.Controls.Add(New Label With {.Text = tab.Caption, .AutoSize = True, .Font = New Font(Font, FontStyle.Bold)})
                For Each group As RibbonGroup In tab.Groups
                    Dim box As New GroupBox With {.Text = group.Caption}
                    Dim row As New FlowLayoutPanel With {.Location = New Point(6, 18)}
                    For Each control As Mindjet.MindManager.Interop.Control In group.GroupControls
                        AddControl(row, control)
                    Next
                    row.Size = row.GetPreferredSize(New Size(760, 0))
                    box.Size = row.Size + New Size(12, 24)
                    box.Controls.Add(row)
                    _ribbon.Controls.Add(box)
                Next
            Next
            AddHandler _maps.SelectedIndexChanged, AddressOf MapChosen
            AddHandler _topics.AfterSelect, Sub(s, e) _app.ActiveDocument.Selection.PrimaryTopic = CType(e.Node.Tag, Topic)
            AddHandler _timer.Tick, Sub() RefreshAll()
            _timer.Start()
            RefreshAll()
        End Sub

        Private Sub AddControl(ByVal row As FlowLayoutPanel, ByVal control As Mindjet.MindManager.Interop.Control)
            If control.Kind = ControlKind.Separator Then
                row.Controls.Add(New Label With {.Width = 2, .Height = 28, .BorderStyle = BorderStyle.Fixed3D})
                Return
            End If
            Dim button As New Button With {.AutoSize = True, .Height = 28, .Name = control.Command.Name}
            AddHandler button.Click, Sub() Run(control.Command)
            row.Controls.Add(button)
            _buttons.Add(New KeyValuePair(Of Object, Command)(button, control.Command))
            If control.Kind = ControlKind.TwoPartButton Then
                Dim menu As New ContextMenuStrip
                For Each item As Mindjet.MindManager.Interop.Control In control.Controls
                    Dim entry As New ToolStripMenuItem With {.Name = item.Command.Name}
                    Dim command As Command = item.Command
                    AddHandler entry.Click, Sub() Run(command)
                    menu.Items.Add(entry)
                    _buttons.Add(New KeyValuePair(Of Object, Command)(entry, command))
                Next
                Dim arrow As New Button With {.Text = "▼", .Width = 24, .Height = 28, .Name = control.Command.Name & "_DropDown"}
                AddHandler arrow.Click, Sub()
                                            RefreshAll()
                                            menu.Show(arrow, 0, arrow.Height)
                                        End Sub
                row.Controls.Add(arrow)
            End If
        End Sub

        ''' <summary>Raises the command's Click; an exception is shown, as the host does.</summary>
        Private Sub Run(ByVal command As Command)
            _timer.Stop()
            Try
                command.Execute()
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "Add-in error")
            End Try
            RefreshAll()
            _timer.Start()
        End Sub

        Private Sub MapChosen(ByVal sender As Object, ByVal e As EventArgs)
            Dim doc As Document = TryCast(_maps.SelectedItem, MapItem)?.Document
            If doc IsNot Nothing AndAlso doc IsNot _app.ActiveDocument Then
                doc.Activate()
                RefreshAll()
            End If
        End Sub

        Private Sub RefreshAll()
            _timer.Stop()
            For Each pair In _buttons
                Dim enabled, checked As Boolean
                pair.Value.QueryState(enabled, checked)
                Dim caption As String = If(checked, "✔ ", "") & pair.Value.Caption
                If TypeOf pair.Key Is Button Then
                    Dim b As Button = CType(pair.Key, Button)
                    b.Text = caption
                    b.Enabled = enabled
                    b.Visible = pair.Value.VisibleInRibbon
                Else
                    Dim m As ToolStripMenuItem = CType(pair.Key, ToolStripMenuItem)
                    m.Text = caption
                    m.Enabled = enabled
                    m.Visible = pair.Value.VisibleInRibbon
                End If
            Next
            Dim active As Document = _app.ActiveDocument
            Dim docs As New List(Of MapItem)
            For Each d As Document In _app.Documents
                docs.Add(New MapItem(d))
            Next
            If String.Join("|", docs) <> String.Join("|", _maps.Items.Cast(Of MapItem)) Then
                _maps.Items.Clear()
                _maps.Items.AddRange(docs.ToArray())
            End If
            _maps.SelectedIndex = docs.FindIndex(Function(i) i.Document Is active)
            ShowTopics(active)
            _timer.Start()
        End Sub

        ''' <summary>
        ''' The map appears as an indented text tree instead of the host's drawn map, and a filtered
        ''' topic is still listed, marked (hidden), where the host hides it.
        ''' </summary>
        Private Sub ShowTopics(ByVal doc As Document)
            Dim nodes As New List(Of TreeNode)
            If doc IsNot Nothing Then
                For Each t As Topic In doc.RootTopics
                    nodes.Add(NodeOf(t))
                Next
            End If
            Dim shape As String = String.Join("|", nodes.Select(Function(n) Describe(n)))
            If shape = _shownTree Then Return
            _shownTree = shape
            _topics.Nodes.Clear()
            _topics.Nodes.AddRange(nodes.ToArray())
            _topics.ExpandAll()
            If doc IsNot Nothing AndAlso doc.Selection.PrimaryTopic IsNot Nothing Then
                _topics.SelectedNode = FindNode(_topics.Nodes, doc.Selection.PrimaryTopic)
            End If
        End Sub

        Private Function NodeOf(ByVal t As Topic) As TreeNode
            Dim text As String = t.Text.Replace(vbCr, "").Replace(vbLf, " / ")
            ' A hyperlink shows as its address in the node text rather than as the host's link
            ' icon on the topic.
            If t.HasHyperlink Then text &= "  → " & t.Hyperlink.Address
            If t.Filtered Then text &= "  (hidden)"
            Dim node As New TreeNode(text) With {.Tag = t}
            For Each child As Topic In t.SubTopics
                node.Nodes.Add(NodeOf(child))
            Next
            Return node
        End Function

        Private Shared Function Describe(ByVal n As TreeNode) As String
            Return n.Text & "(" & String.Join(",", n.Nodes.Cast(Of TreeNode).Select(Function(c) Describe(c))) & ")"
        End Function

        Private Shared Function FindNode(ByVal nodes As TreeNodeCollection, ByVal t As Topic) As TreeNode
            For Each n As TreeNode In nodes
                If n.Tag Is t Then Return n
                Dim found As TreeNode = FindNode(n.Nodes, t)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Class MapItem
            Public ReadOnly Document As Document

            Public Sub New(ByVal document As Document)
                Me.Document = document
            End Sub

            Public Overrides Function ToString() As String
                Return Document.Name
            End Function
        End Class
    End Class

End Namespace
