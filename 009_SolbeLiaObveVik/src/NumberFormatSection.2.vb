' Single-instance, user-defined section that holds how generated numbers are formatted: a name, a
' digit count, a prefix and a suffix. CreateFormatObject copies these into a NumberFormat object,
' which the number generator sections attach to the generators they build. New elements are
' written with a fresh GUID Id and an Increment attribute of 1, though no property here reads
' Increment.
Imports SolbeLia.NumberGenerator
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	''' <summary>
	''' represents a obvevik profile NumberFormat section
	''' </summary>
	<SingleInstanceOnly()>
	Public Class NumberFormatSection
		Inherits UserDefinedProfileSection

#Region "Constructors"

		Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Friend Sub New()
		End Sub

		Friend Sub New(ByVal e As XElement)
			MyBase.New(e)
		End Sub

#End Region 'Constructors

		''' <summary>
		''' Builds a fresh NumberFormat on every call, so later edits to the returned object do not
		''' reach the section; Digits 5 with Prefix "P-" gives NumberOfDigits 5 and Prefix "P-".
		''' </summary>
		Public Function CreateFormatObject() As NumberFormat
			Dim format As New NumberFormat()
			format.NumberOfDigits = Me.Digits
			format.Prefix = Prefix
			format.Suffix = Suffix

			Return format
		End Function


		Protected Overrides Function CreateElement() As XElement
			' Increment is set to 1 only when the element is first created.
			Return <cw:NumberFormat Id=<%= Guid.NewGuid().ToString() %> Increment="1"/>
		End Function

		Public Overrides ReadOnly Property IsBuiltinSection() As [Boolean]
			Get
				Return False
			End Get
		End Property

#Region "Name"

		<PropertyCategory("GeneralProperties")>
		<IsEditableProperty()>
		Public Property Name() As String
			Get
				Return Me.Property("Name").Value
			End Get
			Set(ByVal value As [String])
				Me.Property("Name").Value = value
			End Set
		End Property

#End Region

#Region "Value Format"

		<PropertyCategory("ValueFormat")>
		<IsEditableProperty()>
		Public Property Digits() As [Int32]
			Get
				Return Me.TypedProperty(Of [Int32])("Digits").TypedValue
			End Get
			Set(ByVal value As [Int32])
				Me.TypedProperty(Of [Int32])("Digits").TypedValue = value
			End Set
		End Property

		<PropertyCategory("ValueFormat")>
		<IsEditableProperty()>
		Public Property Prefix() As String
			Get
				Return Me.Property("Prefix").Value
			End Get
			Set(ByVal value As [String])
				Me.Property("Prefix").Value = value
			End Set
		End Property

		<PropertyCategory("ValueFormat")>
		<IsEditableProperty()>
		Public Property Suffix() As String
			Get
				Return Me.Property("Suffix").Value
			End Get
			Set(ByVal value As [String])
				Me.Property("Suffix").Value = value
			End Set
		End Property

#End Region

	End Class

End Namespace
