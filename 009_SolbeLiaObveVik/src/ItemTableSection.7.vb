' Describes a table view of items: a name, which is also its display name, a description, an
' activity that updates the table, and the source from which variable values are taken. All four
' settings live in the base class's string-keyed property store, read through [Property] for
' strings and TypedProperty(Of T) for the typed ones. TableViewsSection creates instances of this
' class from legacy cw:TableView elements.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
Partial Public Class ItemTableSection
	Inherits TableSectionBase

#Region "Constuctors"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New(parent As TableViewsSection, serializedSection As SerializedProfileSection)
		MyBase.New(parent, serializedSection)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As System.Xml.Linq.XElement)
		MyBase.New(e)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New()
	End Sub
#End Region

#Region "Properties"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			' Fixed at False, so item tables count as user-defined sections.
			Return False
		End Get
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<IsEditableProperty()> _
	Public Property Name() As String
		Get
			' Name and Description are plain strings; each getter and its setter must use the same
			' literal key.
			Return [Property]("Name").Value
		End Get

		Set(ByVal value As String)
			[Property]("Name").Value = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<IsEditableProperty()> _
	Public Property Description() As String
		Get
			Return [Property]("Description").Value
		End Get

		Set(ByVal value As String)
			[Property]("Description").Value = value
		End Set
	End Property


	'----------------------------------------------------------------------------------------------------------------------------
	<IsActivityReference("UpdateTable")> _
	<System.ComponentModel.Category("Behavior")> _
	<System.ComponentModel.DisplayName("Update table using activity")> _
	Public Property UpdateTableActivity() As ActivitySection
		Get
			' The tag "UpdateTable" names the activity role, while the store key is
			' "UpdateTableActivity".
			Return TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue
		End Get
		Set(ByVal value As ActivitySection)
			TypedProperty(Of ActivitySection)("UpdateTableActivity").TypedValue = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<System.ComponentModel.Category("Behavior")> _
	<System.ComponentModel.DisplayName("Variable value source")> _
	<IsEditableProperty()> _
	Public Property VariableValueSource() As SolbeLia.ObveVik.Activities.Api.VariableValueSource
		Get
			' The type is spelled out in full because, inside this class, the bare name
			' VariableValueSource refers to this property.
			Return TypedProperty(Of SolbeLia.ObveVik.Activities.Api.VariableValueSource)("VariableValueSource").TypedValue
		End Get
		Set(ByVal value As SolbeLia.ObveVik.Activities.Api.VariableValueSource)
			TypedProperty(Of SolbeLia.ObveVik.Activities.Api.VariableValueSource)("VariableValueSource").TypedValue = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			' The display name mirrors Name.
			Return Name
		End Get
	End Property

#End Region

#Region "Methods"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' Does nothing beyond the base class's conversion.
		MyBase.ParseLegacyData()
	End Sub

#End Region
End Class
End Namespace
