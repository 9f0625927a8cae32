' Ties a classification to the activity that creates items for it, with two switches about
' components. The classification and the activity are references to other sections, and the two
' Boolean options are read through TypedProperty(Of Boolean); all four share the base class's
' string-keyed store. It is built under a TableViewsSection, and a new one gets a
' cw:TableItemDefinition element with a fresh GUID Id.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Activities.Api
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
Partial Public Class TableItemDefinitionSection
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
	Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
		Get
			' Fixed at False, so these definitions count as user-defined sections.
			Return False
		End Get
	End Property

	''' <summary>
	''' The display names of this property and the next read as one sentence: "For this
	''' classification..." then "...Create item using this activity:".
	''' </summary>
	<IsProfileSectionReference()> _
	<System.ComponentModel.DisplayName("For this classification...")> _
	Public Property Classification() As ClassificationSectionBase
		Get
			' Typed as ClassificationSectionBase, so any classification section derived from it
			' can be referenced.
			Return TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
		End Get
		Set(value As ClassificationSectionBase)
			TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
		End Set
	End Property


	'----------------------------------------------------------------------------------------------------------------------------
	<IsActivityReference("CreateItem")> _
	<System.ComponentModel.DisplayName("...Create item using this activity:")> _
	Public Property CreateItemActivity() As ActivitySection
		Get
			' Tagged with the activity role "CreateItem" and stored under the key
			' "CreateItemActivity".
			Return TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue
		End Get
		Set(value As ActivitySection)
			TypedProperty(Of ActivitySection)("CreateItemActivity").TypedValue = value
		End Set
	End Property

	''' <summary>
	''' Only this property and PromoteComponents are marked editable and placed in the Behavior
	''' category; the two references above carry no IsEditableProperty tag.
	''' </summary>
	<IsEditableProperty()> _
	<System.ComponentModel.DisplayName("Include components")> _
	<System.ComponentModel.Category("Behavior")> _
	Public Property IncludeComponents() As Boolean
		Get
			Return TypedProperty(Of Boolean)("IncludeComponents").TypedValue
		End Get
		Set(value As Boolean)
			TypedProperty(Of Boolean)("IncludeComponents").TypedValue = value
		End Set
	End Property

	<IsEditableProperty()> _
	<System.ComponentModel.Category("Behavior")> _
	<System.ComponentModel.DisplayName("Promote components")> _
	Public Property PromoteComponents() As Boolean
		Get
			' Stored separately from IncludeComponents under its own key "PromoteComponents".
			Return TypedProperty(Of Boolean)("PromoteComponents").TypedValue
		End Get
		Set(value As Boolean)
			TypedProperty(Of Boolean)("PromoteComponents").TypedValue = value
		End Set
	End Property

#End Region

#Region "Methods"

	'----------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Creates an XElement to hold this section
	''' </summary>
	Protected Overrides Function CreateElement() As XElement
		' Each call makes a new GUID, so each new definition gets its own Id.
		Dim retval = <cw:TableItemDefinition Id=<%= System.Guid.NewGuid() %>/>
		Return retval
	End Function
#End Region
End Class
End Namespace
