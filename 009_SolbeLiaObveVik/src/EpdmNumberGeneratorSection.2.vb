' Describes a number generator section that draws serial numbers from a referenced vault section
' and turns itself into a runnable generator. The serial number name is held twice: as a cached
' field loaded from the element's SerialNumberName attribute in CreateChildren, and as that
' attribute itself, which the setter writes before updating the cache. CreateGenerator reads the
' cached name and the element of the referenced vault, so Vault must be set before it is called.
' An optional number format is copied onto the generator as well.
Imports SolbeLia.NumberGenerator
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class EpdmNumberGeneratorSection
		Inherits NumberGeneratorSectionBase

		Public Overrides Sub CreateChildren()
			' Caches the attribute before the base CreateChildren runs; if the attribute is absent
			' the cache becomes Nothing.
			Me._serialNumberName = Element.@SerialNumberName


			MyBase.CreateChildren()
		End Sub

		Public Overrides ReadOnly Property IsBuiltinSection() As [Boolean]
			Get
				Return False
			End Get
		End Property


#Region "Constructors"
		Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
			MyBase.New(parent, serializedSection)
		End Sub

		Public Sub New()
		End Sub

		Friend Sub New(ByVal e As XElement)
			MyBase.New(e)
		End Sub

#End Region 'Constructors

		Protected Overrides Function CreateElement() As XElement
			Return <cw:EpdmNumberGenerator Id=<%= Guid.NewGuid().ToString() %>/>
		End Function

#Region "Properties"

		''' <summary>
		''' The vault section from which new serial numbers will be created.
		''' </summary>
		<IsProfileSectionReference>
		<PropertyCategory("GeneralProperties")>
		Public Property Vault() As EpdmVaultSection
			Get
				Return TypedProperty(Of EpdmVaultSection)("Vault").TypedValue
			End Get
			Set(ByVal value As EpdmVaultSection)
				TypedProperty(Of EpdmVaultSection)("Vault").TypedValue = value
			End Set
		End Property

		Private _serialNumberName As [String]

		Public Property SerialNumberName() As [String]
			Get
				Return Me._serialNumberName
			End Get
			Set(ByVal value As [String])
				' An equal value skips the write, so the element is left untouched when nothing
				' changes.
				If Me._serialNumberName = value Then
					Return
				End If

				Element.@SerialNumberName = value
				Me._serialNumberName = value
			End Set
		End Property

#End Region

		''' <summary>
		''' Creates a <see cref="NumberGeneratorBase"/> from this section.
		''' </summary>
		Public Overrides Function CreateGenerator() As NumberGeneratorBase
			Dim generator As EpdmNumberGenerator = New EpdmNumberGenerator([SerialNumberName], Vault.Element)
			If NumberFormat IsNot Nothing Then
				generator.NumberFormat = NumberFormat.CreateFormatObject()
			End If

			Return generator
		End Function

	End Class
End Namespace
