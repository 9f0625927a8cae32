' Models an expression group in a user interface: a header, which doubles as the display name, and
' a reference to a variable section. It can be created under a TabSection or a
' UserInterfaceSection, or wrapped around an existing XML element. IsBuiltinSection is False, so
' it counts as user-defined. New groups get a cw:ExpressionGroup element with a fresh GUID Id.
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public Class ExpressionGroupSection
	Inherits UserInterfaceElementSection

#Region "Constructors"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New(parent As TabSection, serializedSection As SerializedProfileSection)
		' Attaches the group to a tab; the Friend overload below takes a user interface as the
		' parent instead.
		MyBase.New(parent, serializedSection)
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(parent As UserInterfaceSection, serializedSection As SerializedProfileSection)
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
	<IsProfileSectionReference()>
	Public Property Variable() As VariableSection
		Get
			' Holds a reference to a VariableSection object stored under the key "Variable", the
			' same key the setter writes.
			Return TypedProperty(Of VariableSection)("Variable").TypedValue
		End Get
		Set(value As VariableSection)
			TypedProperty(Of VariableSection)("Variable").TypedValue = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			' Fixed at False, unlike the built-in container sections such as
			' UserInterfacesSection, which return True.
			Return False
		End Get
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<IsEditableProperty>
	Public Property Header() As String
		Get
			Return [Property]("Header").Value
		End Get

		Set(ByVal value As String)
			[Property]("Header").Value = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			' Follows Header, so an unset header gives an unset display name.
			Return Header
		End Get
	End Property

#End Region

#Region "Methods"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		' Each call makes a new GUID, so each freshly created group gets its own Id.
		Dim retval = <cw:ExpressionGroup Id=<%= System.Guid.NewGuid().ToString() %>/>
		Return retval
	End Function
#End Region
End Class
End Namespace
