' Variable target types describe where a variable's value lives. Each subclass wraps one XML
' element and exposes its settings through a name-keyed property table built during construction.
' Parse reads an element's local name and constructs the matching subclass, while the
' single-argument constructors create a fresh default element through CreateElement instead.
' Subclasses derive ParameterPath as an "id@Collection" string and decide whether ValueSource is
' stored, fixed or rejected. Equality and hashing depend on the subclass alone, so any two targets
' of the same kind compare equal.
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
    Partial Public MustInherit Class VariableTargetType
        ''' <summary>
        ''' Filled once in each constructor from the wrapped element. The indexer and TypedProperty
        ''' look names up here, so a name that CreateProperties did not produce throws
        ''' KeyNotFoundException.
        ''' </summary>
        Private _properties As Dictionary(Of String, ProfileSectionProperty)
        Private _element As XElement

        ''' <summary>
        ''' Wraps an existing element as it is. _element is assigned before CreateProperties, so the
        ''' table is built over the same element that Element later returns.
        ''' </summary>
        Protected Sub New(target As VariableTargetSection, e As XElement)
            _element = e
            _target = target
            _properties = ProfileSection.CreateProperties(Me, target, e)
        End Sub

        ''' <summary>
        ''' CreateElement is overridable and runs here, during base construction and before any
        ''' subclass field initializers. Overrides must therefore build the element from constants
        ''' only, as the ones below do.
        ''' </summary>
        Protected Sub New(target As VariableTargetSection)
            _element = CreateElement()
            _target = target
            _properties = ProfileSection.CreateProperties(Me, target, _element)
        End Sub

        Default Public ReadOnly Property [Property](name As String) As ProfileSectionProperty
            Get
                Return _properties(name)
            End Get
        End Property

        ''' <summary>
        ''' Casts the untyped entry, so asking for the wrong T throws InvalidCastException rather
        ''' than returning Nothing.
        ''' </summary>
        Public Function TypedProperty(Of T)(name As String) As TypedProfileSectionProperty(Of T)
            Return DirectCast(Me(name), TypedProfileSectionProperty(Of T))
        End Function

        Public ReadOnly Property Target As VariableTargetSection
            Get
                Return _target
            End Get
        End Property

        Friend ReadOnly Property Element As XElement
            Get
                Return _element
            End Get
        End Property

        Protected MustOverride Function CreateElement() As XElement

        Public MustOverride ReadOnly Property ParameterPath As String

        Public MustOverride Property ValueSource As VariableValueSource

        Public MustOverride ReadOnly Property DisplayName As String

        ''' <summary>
        ''' A Nothing element yields a CustomProperty target with a freshly created element.
        ''' Otherwise only the local name is matched, so the namespace prefix plays no part. For
        ''' example, an element named var:Attribute becomes an AttributeVariableTargetType, and any
        ''' unlisted name throws ArgumentException carrying that name.
        ''' </summary>
        Public Shared Function Parse(target As VariableTargetSection, variableTypeElement As XElement) As VariableTargetType
            If variableTypeElement Is Nothing Then
                'Not backed by element => Must be custom property
                Return New CustomPropertyVariableTargetType(target)
            Else
                'Analyze XElement
                Select Case variableTypeElement.Name.LocalName
                    Case "Attribute"
                        Return New AttributeVariableTargetType(target, variableTypeElement)
                    Case "TemporaryVariable"
                        Return New TemporaryVariableVariableTargetType(target, variableTypeElement)
                    Case "ReferencedVariable"
                        Return New ReferencedVariableVariableTargetType(target, variableTypeElement)
                    Case "CustomProperty"
                        Return New CustomPropertyVariableTargetType(target, variableTypeElement)
                    Case "SummaryInfo"
                        Return New SummaryInfoVariableTargetType(target, variableTypeElement)
                    Case "SolidWorksMaterialData"
                        Return New SolidWorksMaterialDataTargetType(target, variableTypeElement)
                    Case "EpdmVariable"
                        Return New EpdmVariableTargetType(target, variableTypeElement)
                    Case "ActivityVariable"
                        Return New ActivityVariableTargetType(target, variableTypeElement)
                    Case Else
                        Throw New ArgumentException($"Invalid variable type: {variableTypeElement.Name.LocalName}")
                End Select
            End If
        End Function

        ''' <summary>
        ''' Runs the element back through Parse with the same target and the same XElement object.
        ''' The result is a new instance of the same subclass whose Element is the very element this
        ''' one wraps.
        ''' </summary>
        Public Function Clone() As VariableTargetType
            Return VariableTargetType.Parse(_target, Element)
        End Function

        ''' <summary>
        ''' Compares the runtime subclass only. Two TemporaryVariable targets with different value
        ''' sources are equal, while a TemporaryVariable and an EpdmVariable never are.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Return obj IsNot Nothing AndAlso Me.GetType Is obj.GetType
        End Function

        ''' <summary>
        ''' Hashes the runtime type, so instances that Equals treats as equal always hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.GetType.GetHashCode
        End Function
    End Class

    ''' <summary>
    ''' Defines a target to a temporary variable
    ''' </summary>
    Public Class TemporaryVariableVariableTargetType
        Inherits VariableTargetType
        ''' <summary>
        ''' Cache for ParameterPath; it stays Nothing until a parent VariableSection is found.
        ''' </summary>
        Private _path As String

        Friend Sub New(target As VariableTargetSection, e As XElement)
            MyBase.New(target, e)
        End Sub

        Public Sub New(target As VariableTargetSection)
            MyBase.New(target)
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Temporary Variable"
            End Get
        End Property

        <IsEditableProperty>
        Public Overrides Property ValueSource As VariableValueSource
            Get
                ' A missing or empty stored value falls back to UserEntered. Any other text must
                ' parse as a VariableValueSource, or Enum.Parse throws ArgumentException.
                Dim val = Me("ValueSource").Value
                If String.IsNullOrEmpty(val) Then Return VariableValueSource.UserEntered
                Return [Enum].Parse(GetType(VariableValueSource), val)
            End Get
            Set(value As VariableValueSource)
                ' Stores the member name, which is what the getter parses back.
                Me("ValueSource").Value = value.ToString
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e = <var:TemporaryVariable xmlns:var="http://www.solbelia.example/Schemas/VariableDefinition.1.0.0.xsd"/>
            Return e
        End Function

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                ' Computed on first read by walking up to the nearest VariableSection, so a
                ' section with Id V1 gives V1@TemporaryVariables. Without such a parent the result
                ' is Nothing and the search runs again on the next read. Once set, the path is
                ' reused on every later read.
                If _path Is Nothing Then
                    Dim varsection As VariableSection = Target.FindParent(Of VariableSection)()
                    If varsection IsNot Nothing Then
                        Dim varsectionId As String = DirectCast(varsection, XmlElementSectionBase).Id
                        _path = $"{varsectionId}@TemporaryVariables"
                    End If
                End If
                Return _path
            End Get
        End Property
    End Class

    Public Class EpdmVariableTargetType
        Inherits VariableTargetType

        Friend Sub New(target As VariableTargetSection, e As XElement)
            MyBase.New(target, e)
        End Sub

        Public Sub New(target As VariableTargetSection)
            MyBase.New(target)
        End Sub

        <IsEditableProperty>
        Public Property TypeName As String
            Get
                Return Me("Type").Value
            End Get
            Set(value As String)
                Me("Type").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "EPDM Variable"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' New elements default to Type FileId, so a fresh target's ParameterPath is
            ' FileId@EpdmVariables.
            Dim e = <var:EpdmVariable Type="FileId" xmlns:var="http://www.solbelia.example/Schemas/VariableDefinition.1.0.0.xsd"/>
            Return e
        End Function

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                ' Built from the Type value on every read, so changing TypeName changes the path
                ' immediately.
                Return $"{TypeName}@EpdmVariables"
            End Get
        End Property

        Public Overrides Property ValueSource As VariableValueSource
            Get
                ' Fixed at DocumentVariable. The setter throws for any value, even for
                ' DocumentVariable itself.
                Return VariableValueSource.DocumentVariable
            End Get
            Set(value As VariableValueSource)
                Throw New InvalidOperationException("Epdm variable value source cannot be changed.")
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Defines a variable which value is mirrored from another variable
    ''' </summary>
    Public Class ReferencedVariableVariableTargetType
        Inherits VariableTargetType

        Friend Sub New(target As VariableTargetSection, e As XElement)
            MyBase.New(target, e)
        End Sub

        Public Sub New(target As VariableTargetSection)
            MyBase.New(target)
        End Sub

        <IsProfileSectionReference>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim section = Me.Variable
                ' Falls back to a fixed label when the Variable property yields no section.
                If section Is Nothing Then Return "Unknown variable"
                Return $"Variable {section.DisplayName}"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e = <var:ReferencedVariable xmlns:var="http://www.solbelia.example/Schemas/VariableDefinition.1.0.0.xsd"/>
            Return e
        End Function

        Public Overrides Property ValueSource As VariableValueSource
            Get
                ' Always reports ReferencedVariable. Unlike the EPDM target, the setter accepts
                ' and discards any value without throwing.
                Return VariableValueSource.ReferencedVariable
            End Get
            Set(value As VariableValueSource)
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                ' Returns the raw stored text of the Variable property rather than a path built
                ' from the section it refers to.
                Return Me("Variable").Value
            End Get
        End Property
    End Class

    ''' <summary>
    ''' ProfileSectionProperty target, used to link to a vairable report field activity as source.
    ''' </summary>
    Public Class ActivityVariableTargetType
        Inherits VariableTargetType
        ''' <summary>
        ''' Set only by the element-based constructor, so targets built with the public constructor
        ''' report Nothing as their ParameterPath.
        ''' </summary>
        Private _path As String

        Friend Sub New(target As VariableTargetSection, e As XElement)
            MyBase.New(target, e)
            'We calculate the path to the records here so we do not have to search for the parent item each time.
            'This however requires recalculation on deserialization.
            If e.Parent IsNot Nothing AndAlso e.Parent.Parent IsNot Nothing Then
                Dim activityId = e.Parent.Parent.@Id
                _path = $"{activityId}@ActivityVariables"
            End If
        End Sub

        Public Sub New(target As VariableTargetSection)
            MyBase.New(target)
        End Sub

        <IsActivityReference("WriteVariable")>
        Public Property WriteValueActivityRef As String
            Get
                ' Read straight from the element's attribute, bypassing the property table; a
                ' missing attribute reads as Nothing.
                Return Element.@WriteValueActivityRef
            End Get
            Set(value As String)
                Element.@WriteValueActivityRef = value
            End Set
        End Property

        <IsActivityReference("ReadVariable")>
        Public Property ReadValueActivityRef As String
            Get
                Return Element.@ReadValueActivityRef
            End Get
            Set(value As String)
                Element.@ReadValueActivityRef = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim e = <var:ActivityVariable xmlns:var="http://www.solbelia.example/Schemas/VariableDefinition.1.0.0.xsd"/>
            Return e
        End Function

        <IsEditableProperty>
        Public Overrides Property ValueSource As VariableValueSource
            Get
                Dim val = Me("ValueSource").Value
                If String.IsNullOrEmpty(val) Then Return VariableValueSource.UserEntered
                Return [Enum].Parse(GetType(VariableValueSource), val)
            End Get
            Set(value As VariableValueSource)
                ' The check runs before anything is written, so a rejected ItemProperty leaves the
                ' stored value unchanged. Every other member is stored by name, as in the
                ' temporary-variable target.
                If value = VariableValueSource.ItemProperty Then Throw New ArgumentException("Custom properties cannot be item-specific.")
                Me("ValueSource").Value = value.ToString
            End Set
        End Property

        Public Overrides ReadOnly Property ParameterPath As String
            Get
                ' Returns the value fixed at construction; it is not recomputed if the element
                ' later moves in the tree.
                Return _path
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Activity Variable"
            End Get
        End Property
    End Class
End Namespace
