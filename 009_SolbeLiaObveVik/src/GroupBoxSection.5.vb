' Represents a group box inside a user interface, known to users by its header. During legacy
' conversion it turns each cw:Variable child into a VariableInputSection before the base
' conversion runs. ToString builds a path from the owning user interface's name and the header.
' New group boxes get a cw:GroupBox element with a fresh GUID Id.
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public Class GroupBoxSection
	Inherits UserInterfaceElementSection

#Region "Constructors"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Sub New(parent As TabSection, serializedSection As SerializedProfileSection)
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
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			' Fixed at False, so a group box counts as a user-defined section.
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
			Return Header
		End Get
	End Property

#End Region

#Region "Methods"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		Dim retval = <cw:GroupBox Id=<%= System.Guid.NewGuid().ToString() %>/>
		Return retval
	End Function

	'--------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' The title is derived from Header: a header of "Address" gives "Address Contents".
		' Nothing is passed as the factory argument, where UserInterfaceSection passes a function
		' that picks the section type for each element.
		ParseLegacyData(Of VariableInputSection)(Element.<cw:Variable>, String.Format("{0} Contents", Header), Nothing)

		' The group box's own children are converted before the base class's conversion runs.
		MyBase.ParseLegacyData()
	End Sub

	'--------------------------------------------------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		' Looks up a UserInterfaceSection ancestor. With none, "?" is used, giving for example "?
		' / GroupBox Address" instead of "Main / GroupBox Address".
		Dim userInterface = FindParent(Of UserInterfaceSection)()
		Dim uiName = If(userInterface Is Nothing, "?", userInterface.Name)

		Return String.Format("{0} / GroupBox {1}", uiName, Header)
	End Function

#End Region
End Class
End Namespace
