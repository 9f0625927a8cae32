' Models a named tab control inside a user interface. Legacy conversion turns each cw:TabItem
' child into a TabSection, which converts its own cw:GroupBox children. ToString prefixes the name
' with the owning user interface's name. New controls get a cw:TabControl element with a fresh
' GUID Id.
Imports SolbeLia.Library.Common
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

Partial Public Class TabsSection
	Inherits UserInterfaceElementSection

#Region "Constructors"
	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(parent As UserInterfaceSection, child As SerializedProfileSection)
		' Only a UserInterfaceSection can be given as the parent here.
		MyBase.New(parent, child)
	End Sub

	''' <summary>
	''' Parameterless constructor for serialization
	''' </summary>
	Friend Sub New()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	Friend Sub New(e As System.Xml.Linq.XElement)
		MyBase.New(e)
	End Sub

#End Region

#Region "Overrides"
	'----------------------------------------------------------------------------------------------------------------------------
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			' Fixed at False, so a tab control counts as a user-defined section.
			Return False
		End Get
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Name for the tab control.
	''' </summary>
	<IsEditableProperty>
	Public Property Name As String
		Get
			' Stored under the key "Name"; the legacy title and ToString both read it through this
			' property.
			Return [Property]("Name").Value
		End Get

		Set(value As String)
			[Property]("Name").Value = value
		End Set
	End Property


	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Sub ParseLegacyData()
		' The title uses lower-case "tabs": a control named "Main" gives "Main tabs", unlike the
		' "Contents" titles of the other element sections.
		ParseLegacyData(Of TabSection)(Element.<cw:TabItem>, String.Format("{0} tabs", Name), Nothing)
		MyBase.ParseLegacyData()
	End Sub

	'----------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Creates an XElement to hold this section
	''' </summary>
	Protected Overrides Function CreateElement() As XElement
		' Each call makes a new GUID, so each new tab control gets its own Id.
		Return <cw:TabControl Id=<%= System.Guid.NewGuid().ToString() %>/>
	End Function

	'--------------------------------------------------------------------------------------------------------------------------
	Public Overrides Function ToString() As String
		' Without a UserInterfaceSection ancestor, "?" stands in for its name.
		Dim uiParent = FindParent(Of UserInterfaceSection)()
		Return String.Format("{0} / Tabs {1}", If(uiParent Is Nothing, "?", uiParent.Name), Name)
	End Function

#End Region
End Class
End Namespace
