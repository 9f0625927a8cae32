Imports System.Xml.Linq
Imports <xmlns:int="http://www.solbelia.com/Schemas/Cad/Interfaces.1.1.0.xsd">

''' <summary>
''' One part of a link type, read from a pl:ParameterLinkItem element. Its Type attribute names the
''' kind: "Text" for a fixed text, "Selection" for values taken from selected CAD entities.
''' </summary>
Public MustInherit Class ParameterLinkItem

    Private _parent As ParameterLinkType
    Private _source As XElement

    Protected Sub New(ByVal parent As ParameterLinkType, ByVal source As XElement)
        _parent = parent
        _source = source
    End Sub

    Public ReadOnly Property Parent() As ParameterLinkType
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property Source() As XElement
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' Nothing for a Type this program does not know.
    ''' </summary>
    Friend Shared Function Create(ByVal parent As ParameterLinkType, ByVal source As XElement) As ParameterLinkItem
        Select Case source.@Type
            Case "Text"
                Return New ParameterLinkText(parent, source)
            Case "Selection"
                Return New ParameterLinkSelection(parent, source)
        End Select

        Return Nothing
    End Function

End Class

Public Class ParameterLinkText
    Inherits ParameterLinkItem

    Friend Sub New(ByVal parent As ParameterLinkType, ByVal source As XElement)
        MyBase.New(parent, source)
    End Sub

    Public ReadOnly Property Value() As String
        Get
            Return Source.@Value
        End Get
    End Property

End Class

''' <summary>
''' Keeps its selections in an int:Selections child of its element, so they travel with the link
''' type's Source into the link data.
''' </summary>
Public Class ParameterLinkSelection
    Inherits ParameterLinkItem

    Private WithEvents _selections As SelectionInfoCollection
    Private _isActive As Boolean

    Friend Sub New(ByVal parent As ParameterLinkType, ByVal source As XElement)
        MyBase.New(parent, source)

        If source.<int:Selections>.Any() Then
            _selections = SelectionInfoCollection.FromXml(source)
        Else
            _selections = New SelectionInfoCollection
        End If
    End Sub

    ''' <summary>
    ''' The Id of the parameter definition this item writes its selection value to.
    ''' </summary>
    Public ReadOnly Property ParameterRef() As String
        Get
            Return Source.@TargetParameterRef
        End Get
    End Property

    Public ReadOnly Property Selections() As SelectionInfoCollection
        Get
            Return _selections
        End Get
    End Property

    ''' <summary>
    ''' True for the item that takes the next selections.
    ''' </summary>
    Public Property IsActive() As Boolean
        Get
            Return _isActive
        End Get
        Set(ByVal value As Boolean)
            _isActive = value
        End Set
    End Property

    Private Sub _selections_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _selections.CollectionChanged
        Source.<int:Selections>.Remove()
        Source.Add(_selections.ToXml())

        Parent.OnContentChanged(EventArgs.Empty)
    End Sub

End Class
