' Defines the selector variable type. TargetType is its one property stored through the section's
' typed property mechanism. SelectionData, Value and Expression are held only in private fields,
' so they are not persisted through that mechanism. New instances start from an element with empty
' TargetType and Group and a GroupIndex of "0".
Imports System.ComponentModel
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
	<CanBeCreatedByUser(False)>
	<CanBeDeletedByUser(False)>
	Partial Public Class SelectorVariableTypeSection
		Inherits VariableTypeSection

		Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
		End Sub

		<Category("Behavior")>
		<IsEditableProperty>
		Public Property TargetType As SelectorVariableTargetType
			Get
				Return TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue
			End Get
			Set(value As SelectorVariableTargetType)
				TypedProperty(Of SelectorVariableTargetType)("TargetType").TypedValue = value
			End Set
		End Property

		Protected Overrides Function CreateElement() As XElement
			' TargetType and Group start as empty strings, and GroupIndex starts at "0".
			' TargetType is read back as a SelectorVariableTargetType through the typed property.
			Return <var:Selector Id=<%= Guid.NewGuid.ToString %>
					   TargetType=""
					   Group=""
					   GroupIndex="0"/>
		End Function

		''' <summary>
		''' Plain field-backed properties with no change notification and no link to the element.
		''' </summary>
		Public Property SelectionData As String
			Get
				Return _selectionData
			End Get
			Set
				_selectionData = Value
			End Set
		End Property

		Public Property Value As String
			Get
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
			Set
				_expression = Value
			End Set
		End Property
	End Class
End Namespace
