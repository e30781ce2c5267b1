' Stand-in for the host program's object model (Mindjet.MindManager.Interop): maps and topics.
' A map is a plain XML file: <map><topic text="central">...</topic>[floating topics]</map>; a
' topic may carry type="callout|summary|floating", hyperlink, readonly, filtered, shape, color and
' fontsize attributes and <label> and <notes> children.
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq

Namespace Mindjet.MindManager.Interop

    Public Enum MmDocumentType
        mmDocumentTypeMap = 0
        mmDocumentTypeMapTemplate = 1
    End Enum

    Public Enum MmRange
        mmRangeAllTopics = 0
    End Enum

    Public Enum MmZoomOption
        mmZoomOptionFitToMap = 0
    End Enum

    Public Enum MmStandardTopicShape
        mmStandardTopicShapeNone = 0
        mmStandardTopicShapeRoundedRectangle = 1
    End Enum

    Public Enum MmFloatingTopicShape
        mmFloatingTopicShapeNone = 0
    End Enum

    Public Enum MmCalloutTopicShape
        mmCalloutTopicShapeNone = 0
    End Enum

    Public Class DocumentObject
    End Class

    Public Class Documents
        Inherits ItemList(Of Document)
        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application, ByVal visibleOnly As Boolean)
            _app = app
            Items.AddRange(app.OpenDocuments.Where(Function(d) d.Visible OrElse Not visibleOnly))
        End Sub

        ''' <summary>Opens the map file, or hands back the map already open from it; a visible
        ''' map becomes the active one.</summary>
        Public Function Open(ByVal fileName As String, Optional ByVal password As String = "", Optional ByVal visible As Boolean = True) As Document
            ' The password argument is ignored here, while the host uses it to open a protected
            ' map.
            Dim fullName As String = Path.GetFullPath(fileName.Replace("\"c, Path.DirectorySeparatorChar))
            Dim doc As Document = _app.OpenDocuments.Find(Function(d) d.FullName = fullName)
            If doc Is Nothing Then doc = New Document(_app, fullName, XDocument.Load(fullName))
            doc.Visible = doc.Visible OrElse visible
            _app.OpenDocuments.Remove(doc)
            _app.OpenDocuments.Add(doc)
            Return doc
        End Function
    End Class

    Public Class Document
        Inherits DocumentObject
        Private ReadOnly _app As Application
        Private ReadOnly _xml As XDocument
        Friend Visible As Boolean

        Public ReadOnly Property FullName As String
        Public ReadOnly Property Selection As New Selection
        Public Property ZoomFactor As Double = 1
        ''' <summary>
        ''' Type is always mmDocumentTypeMap here, even for a template file, unlike the host.
        ''' </summary>
        Public ReadOnly Property Type As MmDocumentType = MmDocumentType.mmDocumentTypeMap

        Friend Sub New(ByVal app As Application, ByVal fullName As String, ByVal xml As XDocument)
            _app = app
            Me.FullName = fullName
            _xml = xml
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FullName)
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _app.OpenDocuments.Contains(Me)
            End Get
        End Property

        Public ReadOnly Property CentralTopic As Topic
            Get
                Return Topic.Wrap(Me, _xml.Root.Element("topic"))
            End Get
        End Property

        ''' <summary>Every topic of the map, the central one first, then the floating ones; with
        ''' includeFiltered False, hidden (filtered) topics are left out.</summary>
        Public Function Range(ByVal which As MmRange, Optional ByVal includeFiltered As Boolean = True) As List(Of Topic)
            Return _xml.Root.Descendants("topic").Select(Function(e) Topic.Wrap(Me, e)).
                Where(Function(t) includeFiltered OrElse Not t.Filtered).ToList()
        End Function

        ''' <summary>The topics that hang from the map itself: the central and floating ones.</summary>
        Public ReadOnly Property RootTopics As List(Of Topic)
            Get
                Return _xml.Root.Elements("topic").Select(Function(e) Topic.Wrap(Me, e)).ToList()
            End Get
        End Property

        Public Sub Save()
            _xml.Save(FullName)
        End Sub

        Public Sub Close()
            _app.OpenDocuments.Remove(Me)
        End Sub

        Public Sub Activate()
            Visible = True
            _app.OpenDocuments.Remove(Me)
            _app.OpenDocuments.Add(Me)
        End Sub

        ''' <summary>
        ''' The option is ignored and ZoomFactor is set to 1 whatever the map's size, while the host
        ''' computes the factor that fits the map in its window.
        ''' </summary>
        Public Sub Zoom(ByVal zoomOption As MmZoomOption)
            ZoomFactor = 1
        End Sub
    End Class

    Public Class Selection
        Public Property PrimaryTopic As Topic

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return PrimaryTopic Is Nothing
            End Get
        End Property
    End Class

    Public Class Topic
        Inherits DocumentObject
        Private ReadOnly _doc As Document
        Friend ReadOnly Element As XElement

        Private Sub New(ByVal doc As Document, ByVal element As XElement)
            _doc = doc
            Me.Element = element
        End Sub

        ''' <summary>One Topic object per topic element, so that a topic compares equal to itself.</summary>
        Friend Shared Function Wrap(ByVal doc As Document, ByVal element As XElement) As Topic
            Dim t As Topic = element.Annotation(Of Topic)()
            If t Is Nothing Then
                t = New Topic(doc, element)
                element.AddAnnotation(t)
            End If
            Return t
        End Function

        Friend Property Attr(ByVal name As String) As String
            Get
                Return CStr(Element.Attribute(name))
            End Get
            Set(value As String)
                Element.SetAttributeValue(name, value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return If(Attr("text"), "")
            End Get
            Set(value As String)
                Attr("text") = value
            End Set
        End Property

        Public ReadOnly Property Title As New TopicTitle(Me)
        Public ReadOnly Property Shape As New TopicShape(Me)
        Public ReadOnly Property TextColor As New TopicColor(Me)
        Public ReadOnly Property Font As New TopicFont(Me)
        Public ReadOnly Property TextLabels As New TextLabels(Me)
        Public ReadOnly Property Notes As New Notes(Me)

        Public ReadOnly Property SubTopics As List(Of Topic)
            Get
                Return Element.Elements("topic").Select(Function(e) Wrap(_doc, e)).ToList()
            End Get
        End Property

        Private ReadOnly Property Kind As String
            Get
                Return If(Attr("type"), "")
            End Get
        End Property

        Private ReadOnly Property IsCentralTopic As Boolean
            Get
                Return Element.Parent.Name = "map" AndAlso Kind <> "floating"
            End Get
        End Property

        Public ReadOnly Property IsFloatingTopic As Boolean
            Get
                Return Kind = "floating"
            End Get
        End Property

        Public ReadOnly Property IsCalloutTopic As Boolean
            Get
                Return Kind = "callout"
            End Get
        End Property

        Public ReadOnly Property IsSummaryTopic As Boolean
            Get
                Return Kind = "summary"
            End Get
        End Property

        ''' <summary>A plain topic under another topic.</summary>
        Public ReadOnly Property IsSubTopic As Boolean
            Get
                Return Element.Parent.Name = "topic" AndAlso Kind = ""
            End Get
        End Property

        ''' <summary>A plain topic right under the central topic.</summary>
        Public ReadOnly Property IsMainTopic As Boolean
            Get
                Return IsSubTopic AndAlso Wrap(_doc, Element.Parent).IsCentralTopic
            End Get
        End Property

        Public Property Filtered As Boolean
            Get
                Return Attr("filtered") = "true"
            End Get
            Set(value As Boolean)
                Attr("filtered") = If(value, "true", Nothing)
            End Set
        End Property

        Public ReadOnly Property HasHyperlink As Boolean
            Get
                Return Attr("hyperlink") IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Hyperlink As Hyperlink
            Get
                Return If(HasHyperlink, New Hyperlink(Me), Nothing)
            End Get
        End Property

        Public Function CreateHyperlink(ByVal address As String) As Hyperlink
            Attr("hyperlink") = address
            Return Hyperlink
        End Function

        Public Function AddSubTopic(ByVal text As String) As Topic
            Dim e As New XElement("topic", New XAttribute("text", text))
            Element.Add(e)
            Return Wrap(_doc, e)
        End Function

        Public Sub Delete()
            If _doc.Selection.PrimaryTopic Is Me Then _doc.Selection.PrimaryTopic = Nothing
            Element.Remove()
        End Sub
    End Class

    Public Class TopicPart
        Protected ReadOnly Owner As Topic

        Friend Sub New(ByVal owner As Topic)
            Me.Owner = owner
        End Sub
    End Class

    Public Class TopicTitle
        Inherits TopicPart

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return Owner.Text
            End Get
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return Owner.Attr("readonly") = "true"
            End Get
            Set(value As Boolean)
                Owner.Attr("readonly") = If(value, "true", Nothing)
            End Set
        End Property
    End Class

    Public Class TopicShape
        Inherits TopicPart

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' Only the standard shape is recorded and the floating and callout arguments are ignored,
        ''' whereas the host applies the one matching the topic's kind.
        ''' </summary>
        Public Sub SetTypes(ByVal standard As MmStandardTopicShape, ByVal floating As MmFloatingTopicShape, ByVal callout As MmCalloutTopicShape)
            Owner.Attr("shape") = standard.ToString()
        End Sub
    End Class

    Public Class TopicColor
        Inherits TopicPart

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        Public Sub SetARGB(ByVal a As Integer, ByVal r As Integer, ByVal g As Integer, ByVal b As Integer)
            Owner.Attr("color") = String.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", a, r, g, b)
        End Sub
    End Class

    Public Class TopicFont
        Inherits TopicPart

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        Public Property Size As Single
            Get
                ' A topic with no fontsize attribute reports 10 here; the host reports the size
                ' its style gives.
                Return If(Owner.Attr("fontsize") Is Nothing, 10, CSng(Owner.Attr("fontsize")))
            End Get
            Set(value As Single)
                Owner.Attr("fontsize") = value.ToString(Globalization.CultureInfo.InvariantCulture)
            End Set
        End Property
    End Class

    Public Class TextLabels
        Inherits TopicPart

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        Public Sub AddTextLabel(ByVal text As String)
            Owner.Element.AddFirst(New XElement("label", text))
        End Sub
    End Class

    ''' <summary>A topic's notes as plain text; an edit is kept only once committed.</summary>
    Public Class Notes
        Inherits TopicPart
        Private _pending As String

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        ''' <summary>
        ''' The text is stored and returned unchanged, with no RTF handling, while the host's
        ''' TextRTF holds the notes as RTF.
        ''' </summary>
        Public Property TextRTF As String
            Get
                Return If(_pending, CStr(Owner.Element.Element("notes")))
            End Get
            Set(value As String)
                _pending = value
            End Set
        End Property

        Public Sub Commit()
            Owner.Element.SetElementValue("notes", _pending)
            _pending = Nothing
        End Sub
    End Class

    Public Class Hyperlink
        Inherits TopicPart

        Friend Sub New(ByVal owner As Topic)
            MyBase.New(owner)
        End Sub

        Public ReadOnly Property Address As String
            Get
                Return Owner.Attr("hyperlink")
            End Get
        End Property

        Public Sub Delete()
            Owner.Attr("hyperlink") = Nothing
        End Sub
    End Class

End Namespace
