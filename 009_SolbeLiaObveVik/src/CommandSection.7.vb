' Wraps a profile command: a header that also serves as its display name, plus a reference to the
' activity the command runs. Both properties read and write through the base class's string-keyed
' property store. CreateElement gives a new command a cw:Command element with a fresh GUID Id.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Activities.Api
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
Partial Public Class CommandSection
	Inherits UserDefinedProfileSection

#Region "Constructors"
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
	Public Overrides ReadOnly Property DisplayName() As String
		Get
			' The display name follows Header, so changing Header renames the command wherever
			' DisplayName is shown.
			Return Header
		End Get
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<IsEditableProperty()>
	Public Property Header() As String
		Get
			' The key "Header" is a literal string, so renaming the property leaves the stored key
			' unchanged; the getter and setter must keep using the same key.
			Return [Property]("Header").Value
		End Get

		Set(ByVal value As String)
			[Property]("Header").Value = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<IsActivityReference("OnCommand")>
	<System.ComponentModel.Category("Behavior")>
	<System.ComponentModel.DisplayName("Activity to run")>
	Public Property Activity() As ActivitySection
		Get
			' The IsActivityReference tag "OnCommand" and the store key "Activity" are separate
			' strings; only the key links the getter to the setter.
			Return TypedProperty(Of ActivitySection)("Activity").TypedValue
		End Get
		Set(ByVal value As ActivitySection)
			TypedProperty(Of ActivitySection)("Activity").TypedValue = value
		End Set
	End Property
#End Region

#Region "Overrides"
	'----------------------------------------------------------------------------------------------------------------------------
	Protected Overrides Function CreateElement() As XElement
		' A new GUID is made on every call, so two newly created commands get different Ids.
		Dim retval = <cw:Command Id=<%= System.Guid.NewGuid().ToString() %>/>
		Return retval
	End Function


#End Region
End Class
End Namespace
