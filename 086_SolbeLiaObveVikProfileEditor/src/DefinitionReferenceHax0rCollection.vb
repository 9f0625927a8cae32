' Turns a set of definition elements into a checkable list whose ticks are stored as reference
' elements in the XML. Each DefinitionReferenceHax0r wraps one definition together with its owning
' collection. IsChecked looks for children of the collection's References element whose reference
' attribute equals the definition's Id, and setting it adds or removes such children. Subclasses
' fix the attribute name, build the reference element in their own namespace, and choose the
' display name.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Linq
Imports System.Xml.Linq
Imports SolbeLia.Cad
Imports SolbeLia.Scripting
Imports SolbeLia.Scripting.ScriptHost


Public Class DefinitionReferenceHax0r

    Private _parent As DefinitionReferenceHax0rCollection
    Private _definitionElement As XElement

    Friend Sub New(ByVal parent As DefinitionReferenceHax0rCollection, ByVal definitionElement As XElement)

        Me._parent = parent
        Me._definitionElement = definitionElement

    End Sub

    Public ReadOnly Property Parent() As DefinitionReferenceHax0rCollection
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property DefinitionElement() As XElement
        Get
            Return _definitionElement
        End Get
    End Property

    ''' <summary>
    ''' The query is lazy and runs again on each access, so it always reflects the current XML. It
    ''' matches the reference attribute against this definition's Id attribute.
    ''' </summary>
    Public ReadOnly Property MatchingParameterElements() As IEnumerable(Of XElement)
        Get

            Return _
                Me._parent.References.Elements.Where( _
                    Function(e) e.Attribute(Me.Parent.ReferenceAttributeName).Value = _
                                _definitionElement.@Id)

        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Parent.GetName(Me)
        End Get
    End Property

    ''' <summary>
    ''' For example, with the parameter subclass, a definition with Id P1 counts as checked while
    ''' the References element holds a child whose ParameterRef is P1.
    ''' </summary>
    Public Property IsChecked() As Boolean
        Get
            Return MatchingParameterElements.Count > 0
        End Get
        Set(ByVal value As Boolean)

            Dim refsWithTargetRef As IEnumerable(Of XElement)
            refsWithTargetRef = MatchingParameterElements

            If value = True Then
                ' Set the value to true

                If refsWithTargetRef.Count = 0 Then

                    Dim newReference As XElement

                    newReference = Parent.CreateReferenceElement(Me)

                    Me._parent.References.Add(newReference)
                End If

            Else
                ' Set the value to false

                If refsWithTargetRef.Count >= 1 Then

                    ' ToList takes a snapshot first, because removing nodes while enumerating the
                    ' live query over References would disturb it; every duplicate reference is
                    ' removed.
                    For Each parameterRef In refsWithTargetRef.ToList()
                        parameterRef.Remove()
                    Next

                End If
            End If

        End Set
    End Property

End Class

''' <summary>
''' Items are created once, in the constructor, from the definitions; the XML is edited through
''' References, not through the collection's own items.
''' </summary>
Public MustInherit Class DefinitionReferenceHax0rCollection
    Inherits ObservableCollection(Of DefinitionReferenceHax0r)

    Private _referenceAttributeName As String
    Private _definitions As IEnumerable(Of XElement)
    Private _referencesElement As XElement

    Friend MustOverride Function CreateReferenceElement(ByVal h As DefinitionReferenceHax0r) As XElement
    Friend MustOverride Function GetName(ByVal h As DefinitionReferenceHax0r) As String

    Friend Sub New(ByVal definitions As IEnumerable(Of XElement), _
   ByVal referenceElements As XElement, ByVal referenceAttributeName As String)
        MyBase.New()

        _definitions = definitions
        _referencesElement = referenceElements
        _referenceAttributeName = referenceAttributeName

        ' Definitions is enumerated here once, in document order, giving one item per definition
        ' element.
        For Each listItem In From i In _definitions Select New DefinitionReferenceHax0r(Me, i)
            Me.Add(listItem)
        Next

    End Sub

    Public ReadOnly Property ReferenceAttributeName() As String
        Get
            Return _referenceAttributeName
        End Get
    End Property


    Public ReadOnly Property Definitions() As IEnumerable(Of XElement)
        Get
            Return _definitions
        End Get
    End Property

    Public ReadOnly Property References() As XElement
        Get
            Return _referencesElement
        End Get
    End Property
End Class

Public Class ParameterDefinitionHax0rCollection
    Inherits DefinitionReferenceHax0rCollection

    Friend Sub New(ByVal definitions As IEnumerable(Of XElement), _
        ByVal referenceElements As XElement)
        MyBase.New(definitions, referenceElements, "ParameterRef")
    End Sub
    
    Friend Overrides Function CreateReferenceElement(ByVal h As DefinitionReferenceHax0r) As XElement
        Dim refElement As XElement

        ' The reference element carries only the definition's Id, under the attribute name passed
        ' to the base constructor, so MatchingParameterElements can find it again.
        refElement = <pd:Parameter ParameterRef=<%= h.DefinitionElement.@Id %> xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd"/>

        Return refElement
    End Function

    Friend Overrides Function GetName(ByVal h As DefinitionReferenceHax0r) As String

        ' For a definition named Width inside a parent named Group, the result is Group \ Width.
        Return String.Format( _
            "{0} \ {1}", _
            h.DefinitionElement.Parent.@Name, _
            h.DefinitionElement.@Name)

    End Function

End Class

Public Class ComponentProcessorDefinitionHax0rCollection
    Inherits DefinitionReferenceHax0rCollection

    Friend Sub New(ByVal definitions As IEnumerable(Of XElement), _
        ByVal referenceElements As XElement)
        MyBase.New(definitions, referenceElements, "ComponentProcessorRef")
    End Sub
    
    Friend Overrides Function CreateReferenceElement(ByVal h As DefinitionReferenceHax0r) As XElement
        Dim refElement As XElement

        ' Uses the document manager namespace and the ComponentProcessorRef attribute, which is
        ' the same pair the matching query reads.
        refElement = <dm:ComponentProcessor ComponentProcessorRef=<%= h.DefinitionElement.@Id %> xmlns:dm="http://www.solbelia.com/Schemas/Cad/DocumentManager.1.2.0.xsd"/>

        Return refElement
    End Function

    Friend Overrides Function GetName(ByVal h As DefinitionReferenceHax0r) As String
        Return h.DefinitionElement.@Name
    End Function

End Class
