' Defines a selector variable section. Its TargetType is kept as a typed section property, while
' its selection data, value and expression are held in plain backing fields. CreateElement
' supplies the XML for a new instance: a var:Selector element with a fresh GUID Id and default
' attributes. The TargetType accessors then look up that property by the name "TargetType".
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
<CanBeDeletedByUser(False)>
Partial Public Class SelectorVariableTypeSection
    Inherits VariableTypeSection
#Region "Constructors"
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        ' Each constructor only forwards to the matching VariableTypeSection constructor, and the
        ' parameterless one adds no work of its own.
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub
#End Region

#Region "Public Properties"
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property TargetType As SelectorVariableTargetType
        Get
            ' The lookup key "TargetType" is spelled the same as the attribute CreateElement
            ' writes, so rename the two together.
            Return TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue
        End Get
        Set(value As SelectorVariableTargetType)
            TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue = value
        End Set
    End Property
#End Region
#Region "Private Methods"
    Protected Overrides Function CreateElement() As XElement
        ' New selectors target the selected item, with an empty group and group index 0.
        Dim result As XElement = <var:Selector Id=<%= Guid.NewGuid().ToString() %> TargetType=<%= SelectorVariableTargetType.Selected %> Group="" GroupIndex="0"/>

        Return result
    End Function

#End Region

#Region "Fields"

    ''' <summary>
    ''' Unlike TargetType, SelectionData, Value and Expression read and write plain fields rather
    ''' than section properties. These accessors therefore never touch the variable's XML element.
    ''' </summary>
    Public Property SelectionData As String
        Get
            Return _selectionData
        End Get
        Set(value As String)
            _selectionData = value
        End Set
    End Property
    Public Property Value As String
        Get
            ' Unlike SelectionData's setter, this setter names its parameter newValue, which
            ' avoids reusing the word Value inside a property of that name.
            Return _value
        End Get
        Set(newValue As String)
            _value = newValue
        End Set
    End Property

    Public Property Expression As String
        Get
            Return _expression
        End Get
        Set(value As String)
            _expression = value
        End Set
    End Property

#End Region
End Class
End Namespace
