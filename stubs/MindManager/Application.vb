' Stand-in for the host program's object model (Mindjet.MindManager.Interop): the application,
' its commands and its ribbon, with only what the add-in and the host stand-in call.
Imports System.Collections.Generic

Namespace Mindjet.MindManager.Interop

    Public Class Application
        Private ReadOnly _commands As New Commands
        Private ReadOnly _ribbon As New Ribbon
        Friend ReadOnly OpenDocuments As New List(Of Document)

        ''' <summary>
        ''' Name, Version and Edition are fixed values here, while the host reports those of the
        ''' running program.
        ''' </summary>
        Public ReadOnly Property Name As String = "MindManager"
        Public ReadOnly Property Version As String = "17.0"
        Public ReadOnly Property Edition As String = "Professional"

        Public ReadOnly Property Commands As Commands
            Get
                Return _commands
            End Get
        End Property

        Public ReadOnly Property Ribbon As Ribbon
            Get
                Return _ribbon
            End Get
        End Property

        ''' <summary>The open maps; with visibleOnly False, those opened hidden too.</summary>
        Public ReadOnly Property Documents(Optional ByVal visibleOnly As Boolean = True) As Documents
            Get
                Return New Documents(Me, visibleOnly)
            End Get
        End Property

        ''' <summary>The visible map that was opened or activated last.</summary>
        Public ReadOnly Property ActiveDocument As Document
            Get
                Return OpenDocuments.FindLast(Function(d) d.Visible)
            End Get
        End Property
    End Class

    Public Class Commands
        ''' <summary>
        ''' progId is ignored here, whereas the host ties the new command to the add-in with that
        ''' ProgId.
        ''' </summary>
        Public Function Add(ByVal progId As String, ByVal name As String) As Command
            Return New Command(name)
        End Function
    End Class

    Public Class Command
        Public Event Click()
        Public Event UpdateState(ByRef pEnabled As Boolean, ByRef pChecked As Boolean)

        Public ReadOnly Property Name As String
        Public Property Caption As String = ""
        Public Property ToolTip As String = ""
        Public Property ImagePath As String = ""
        Public Property LargeImagePath As String = ""
        Public Property BasicCommand As Boolean
        Public Property AutomaticCallbackContext As Boolean = True
        Public Property VisibleInRibbon As Boolean = True

        Friend Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        ''' <summary>What the host does when the user clicks the command's control.</summary>
        Public Sub Execute()
            RaiseEvent Click()
        End Sub

        ''' <summary>What the host does before drawing the control: disabled and unchecked
        ''' unless a handler says otherwise.</summary>
        Public Sub QueryState(ByRef enabled As Boolean, ByRef checked As Boolean)
            enabled = False
            checked = False
            RaiseEvent UpdateState(enabled, checked)
        End Sub
    End Class

    Public Class Ribbon
        Public ReadOnly Property Tabs As New RibbonTabs
    End Class

    ''' <summary>An ordered collection with the host's Count/Item/For Each.</summary>
    Public Class ItemList(Of T)
        Implements IEnumerable(Of T)
        Protected ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return Items(index)
            End Get
        End Property

        Protected Function Insert(ByVal index As Integer, ByVal value As T) As T
            Items.Insert(Math.Max(0, Math.Min(index, Items.Count)), value)
            Return value
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class RibbonTabs
        Inherits ItemList(Of RibbonTab)

        Public Function Add(ByVal caption As String, ByVal urn As String) As RibbonTab
            Return Insert(Count, New RibbonTab With {.Caption = caption, .Urn = urn})
        End Function
    End Class

    Public Class RibbonTab
        Public Property Caption As String
        Public Property Urn As String
        Public ReadOnly Property Groups As New RibbonGroups
    End Class

    Public Class RibbonGroups
        Inherits ItemList(Of RibbonGroup)

        Public Function Add(ByVal caption As String, ByVal urn As String) As RibbonGroup
            Return Insert(Count, New RibbonGroup With {.Caption = caption, .Urn = urn})
        End Function
    End Class

    Public Class RibbonGroup
        Public Property Caption As String
        Public Property Urn As String
        Public ReadOnly Property GroupControls As New Controls
    End Class

    Public Enum ControlKind
        Button
        Separator
        TwoPartButton
    End Enum

    Public Class Controls
        Inherits ItemList(Of Control)

        Public Function AddButton(ByVal command As Command, ByVal index As Integer) As Control
            Return Insert(index, New Control(ControlKind.Button, command))
        End Function

        Public Function AddTwoPartButton(ByVal command As Command, ByVal index As Integer) As Control
            Return Insert(index, New Control(ControlKind.TwoPartButton, command))
        End Function

        Public Function AddSeparator(ByVal index As Integer) As Control
            Return Insert(index, New Control(ControlKind.Separator, Nothing))
        End Function
    End Class

    Public Class Control
        Public ReadOnly Property Kind As ControlKind
        Public ReadOnly Property Command As Command
        ''' <summary>The drop-down of a two-part button.</summary>
        Public ReadOnly Property Controls As New Controls

        Friend Sub New(ByVal kind As ControlKind, ByVal command As Command)
            Me.Kind = kind
            Me.Command = command
        End Sub
    End Class

End Namespace
