' Wraps an XML profile section, placed under a classification section, that references a variable
' section and shows that variable's display name. Sections come either from new XML elements or
' from loaded ones, and both paths give the element a GUID Id.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	<ParentSectionType(GetType(ClassificationSectionBase))>
	Public Class ClassificationVariableSection
		Inherits UserDefinedProfileSection

		Public Sub New(parent As ClassificationSectionBase, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Friend Sub New(e As XElement)
			MyBase.New(e)

			' Loaded elements that lack an Id get a new GUID, matching what CreateElement gives
			' new ones.
			If e.Attribute("Id") Is Nothing Then e.@Id = Guid.NewGuid.ToString
		End Sub

		Public Sub New()
		End Sub

		Public Overrides ReadOnly Property DisplayName As String
			Get
				Dim var = Me.Variable
				' With no variable referenced yet, the base class name is shown instead.
				If var Is Nothing Then Return MyBase.DisplayName
				Return var.DisplayName
			End Get
		End Property

		<IsProfileSectionReference>
		Public Property Variable As VariableSection
			Get
				Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
			End Get
			Set(value As VariableSection)
				Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
			End Set
		End Property

		Public ReadOnly Property ClassificationName As String
			Get
				Dim classification = TryCast(Me.Parent, ClassificationSectionBase)
				' Returns "?" when the parent is absent or is not a classification section.
				If classification Is Nothing Then Return "?"
				Return classification.DisplayName
			End Get
		End Property

		Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
			Return MyBase.GetReferences
		End Function

		Protected Overrides Function CreateElement() As XElement
			Dim element = <cw:ClassificationVariable Id=<%= Guid.NewGuid.ToString %>></cw:ClassificationVariable>
			Return element
		End Function

	End Class
End Namespace
