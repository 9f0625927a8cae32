' Pairs a classification with the activity that creates item references for it. Both properties
' are references to other sections, kept in the base class's string-keyed store. It is built under
' a TableViewsSection, and a new one gets a cw:TableItemReferenceDefinition element with a fresh
' GUID Id. Unlike TableItemDefinitionSection, it has no component options and does not override
' IsBuiltinSection.
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik.Activities.Api
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik
Partial Public Class TableItemReferenceDefinitionSection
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
	''' <summary>
	''' This display name and the next one read together as "For this classification... create item
	''' reference using this activity:".
	''' </summary>
	<IsProfileSectionReference()> _
	<System.ComponentModel.DisplayName("For this classification...")> _
	Public Property Classification() As ClassificationSectionBase
		Get
			Return TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue
		End Get
		Set(value As ClassificationSectionBase)
			TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
		End Set
	End Property

	'----------------------------------------------------------------------------------------------------------------------------
	<System.ComponentModel.DisplayName("...create item reference using this activity:")> _
	<IsActivityReference("CreateItemReference")> _
	Public Property CreateItemReferenceActivity() As ActivitySection
		Get
			' Tagged with the activity role "CreateItemReference" and stored under the key
			' "CreateItemReferenceActivity".
			Return TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue
		End Get
		Set(value As ActivitySection)
			TypedProperty(Of ActivitySection)("CreateItemReferenceActivity").TypedValue = value
		End Set
	End Property

#End Region

#Region "Methods"

	'----------------------------------------------------------------------------------------------------------------------------
	''' <summary>
	''' Creates an XElement to hold this section
	''' </summary>
	Protected Overrides Function CreateElement() As XElement
		' A new GUID per call gives each new definition its own Id.
		Dim retval = <cw:TableItemReferenceDefinition Id=<%= System.Guid.NewGuid() %>/>
		Return retval
	End Function
#End Region
End Class
End Namespace
