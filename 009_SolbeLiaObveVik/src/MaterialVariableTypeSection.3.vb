' Defines the material variable type as a profile section whose one configurable piece of state is
' a reference to a list section, kept under the "List" property. ListRef returns that reference as
' the stored string, and List resolves it to the section. New instances start from an element with
' no list chosen and a preset display column.
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
	<CanBeDeletedByUser(False)>
	<CanBeCreatedByUser(False)>
	Public Class MaterialVariableTypeSection
		Inherits VariableTypeSection

		Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New(e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
			MyBase.New()
		End Sub

		Protected Overrides Function CreateElement() As XElement
			' A new element gets a fresh Guid as its Id and an empty list reference. Its display
			' column reference is always the fixed name "MaterialNameColumn".
			Return <var:Material Id=<%= Guid.NewGuid.ToString %>
					   ListRef=<%= String.Empty %>
					   DisplayColumnRef="MaterialNameColumn"/>
		End Function

		Public ReadOnly Property ListRef As String
			Get
				Return [Property]("List").Value
			End Get
		End Property

		<IsProfileSectionReference(GetType(ListSection))>
		Public Property List As ListSection
			Get
				Return TypedProperty(Of ListSection)("List").TypedValue
			End Get
			Set
				TypedProperty(Of ListSection)("List").TypedValue = Value
			End Set
		End Property
	End Class
End Namespace
