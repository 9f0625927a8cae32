' User-defined section that pairs a profile variable, stored as a section reference, with a
' SoveliaVariableName kept as serialized text. The getter builds a new SoveliaVariableName from
' the stored text on every read, even when that text is empty. The setter stores Nothing as an
' empty string and any other value as its Serialize() output.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class SoveliaConnectorVariableSection
		Inherits UserDefinedProfileSection

		Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Friend Sub New(ByVal e As XElement)
			MyBase.New(e)
		End Sub

		Public Sub New()
		End Sub

		<IsProfileSectionReference()>
		<PropertyCategory("GeneralProperties")>
		Public Property Variable() As VariableSection
			Get
				Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
			End Get
			Set(ByVal value As VariableSection)
				Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
			End Set
		End Property

		<PropertyCategory("GeneralProperties")>
		<IsMultipleChoiceProperty()>
		Public Property SoveliaVariableName() As SoveliaVariableName
			Get
				Dim value As String = Me.Property("SoveliaVariableName").Value
				Return New SoveliaVariableName(value)
			End Get
			Set(ByVal value As SoveliaVariableName)
				If value Is Nothing Then
					Me.Property("SoveliaVariableName").Value = String.Empty
				Else
					Me.Property("SoveliaVariableName").Value = value.Serialize()
				End If
			End Set
		End Property

		Protected Overrides Function CreateElement() As XElement
			' Each new element gets its own GUID Id.
			Return <cw:SoveliaConnectorVariable Id=<%= Guid.NewGuid().ToString() %>/>
		End Function

	End Class

End Namespace
