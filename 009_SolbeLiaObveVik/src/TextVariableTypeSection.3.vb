' Defines the text variable type with two editable settings, IsMultiline and Lines. Both are read
' and written through the section's typed properties. New instances start as single-line text with
' one line.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
	<CanBeDeletedByUser(False)>
	<CanBeCreatedByUser(False)>
	Public Class TextVariableTypeSection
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
			' False is formatted with the invariant culture, so the stored attribute text does not
			' depend on the user's culture. Lines starts at 1 to match the single-line default.
			Return <var:Text Id=<%= Guid.NewGuid.ToString %>
					   IsMultiline=<%= False.ToString(CultureInfo.InvariantCulture) %>
					   Lines="1"/>
		End Function

		<IsEditableProperty>
		<Category("Behavior")>
		Public Property IsMultiline As Boolean
			Get
				Return TypedProperty(Of Boolean)("IsMultiline").TypedValue
			End Get
			Set
				TypedProperty(Of Boolean)("IsMultiline").TypedValue = Value
			End Set
		End Property

		<Category("Behavior")>
		<IsEditableProperty>
		Public Property Lines As Integer
			Get
				Return TypedProperty(Of Integer)("Lines").TypedValue
			End Get
			Set
				TypedProperty(Of Integer)("Lines").TypedValue = Value
			End Set
		End Property
	End Class
End Namespace
