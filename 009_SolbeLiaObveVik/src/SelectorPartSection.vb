' Abstract base for the parts of a selector, each backed by an XML element that has Id, Name and
' Description attributes. The parent-only constructor creates a new element and nests it inside
' the parent's element. The constructor that takes an element wraps XML that already exists,
' without moving it.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Public MustInherit Class SelectorPartSection
        Inherits XmlElementSection

        Public Sub New(parent As ProfileSection)
            MyBase.New(parent)

            ' The parent must be an XmlElementSection; any other section type makes DirectCast
            ' throw InvalidCastException.
            Dim selector = DirectCast(parent, XmlElementSection)
            selector.Element.Add(Me.Element)
        End Sub

        Public Sub New(parent As ProfileSection, e As XElement)
            MyBase.New(parent, e)
        End Sub

        Public ReadOnly Property Preview As String
            Get
                ' For example, an Id of "S1" gives "S1: Preview".
                Return String.Format("{0}: Preview", Id)
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                Return MyBase.Id
            End Get
        End Property

        Public Property Name As String
            Get
                Return Element.@Name
            End Get
            Set(value As String)
                Element.@Name = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return Element.@Description
            End Get
            Set(value As String)
                Element.@Description = value
            End Set
        End Property

        Public Overrides ReadOnly Property DragDropBehavior As SolbeLia.ObveVik.DragDropBehavior
            Get
                Return SolbeLia.ObveVik.DragDropBehavior.CanBeCopied
            End Get
        End Property

    End Class
End Namespace
