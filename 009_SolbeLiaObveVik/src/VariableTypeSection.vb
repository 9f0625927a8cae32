' Base type for the section under a VariableSection that says what kind of value the variable
' holds. Legacy data stores that kind as a single child element inside a generic wrapper.
' ParseLegacyData moves the wrapper's Id onto that child and replaces this section with the
' matching subclass built from it. That subclass then parses its own legacy data. A new generic
' section defaults to a single-line Text child.
Imports System.Globalization
Namespace SolbeLia.ObveVik
<CanBeDeletedByUser(False), CanBeCreatedByUser(False)> _
Public Class VariableTypeSection
	Inherits UserDefinedProfileSection

#Region " SERIALIZATION "
	Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
		MyBase.New(parent, serializedSection)
	End Sub

	Public Sub New(e As XElement)
		MyBase.New(e)
	End Sub

	Public Sub New()
		MyBase.New()
	End Sub

#Region " LEGACY DATA PARSING "
	Protected Overrides Sub ParseLegacyData()
		'Parse subclass always constructed from custom XML, even if base class does not derive from legacy.
		If (Me.GetType.BaseType IsNot GetType(UserDefinedProfileSection)) Then
			MyBase.ParseLegacyData()
			Return
		End If

		Dim legacyElement As XElement = Element
		' Requires the wrapper to have at least one child element and an Id attribute; the first
		' child is taken as the element that names the kind.
		Dim XmlProfileSectiontypeChild As XElement = legacyElement.Elements().First
		Dim idAttribute As XAttribute = legacyElement.Attribute("Id")
		' The Id is moved rather than copied, so the replacement section carries the wrapper's Id.
		idAttribute.Remove()
		XmlProfileSectiontypeChild.Add(idAttribute)

		Dim newXmlProfileSectiontype As VariableTypeSection = Nothing
		' For example, a Toggle child becomes a ToggleVariableTypeSection; an unrecognized name
		' replaces nothing and leaves this generic section in place.
		Select Case XmlProfileSectiontypeChild.Name.LocalName
			Case "Color"
				newXmlProfileSectiontype = ReplaceWith(Of ColorVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "Command"
				newXmlProfileSectiontype = ReplaceWith(Of CommandVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "DateTime"
				newXmlProfileSectiontype = ReplaceWith(Of DateVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "DimensionLink"
				newXmlProfileSectiontype = ReplaceWith(Of DimensionLinkVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "Format"
				newXmlProfileSectiontype = ReplaceWith(Of FormatVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "List"
				newXmlProfileSectiontype = ReplaceWith(Of ListVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "Material"
				newXmlProfileSectiontype = ReplaceWith(Of MaterialVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "NumberSequence"
				newXmlProfileSectiontype = ReplaceWith(Of NumberSequenceVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "Selector"
				newXmlProfileSectiontype = ReplaceWith(Of SelectorVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "Text"
				newXmlProfileSectiontype = ReplaceWith(Of TextVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "Toggle"
				newXmlProfileSectiontype = ReplaceWith(Of ToggleVariableTypeSection)(XmlProfileSectiontypeChild)
			Case "User"
				newXmlProfileSectiontype = ReplaceWith(Of UserVariableTypeSection)(XmlProfileSectiontypeChild)
		End Select

		If (newXmlProfileSectiontype IsNot Nothing) Then
			' The replacement's base type is VariableTypeSection, so this call takes the MyBase
			' branch and does not unwrap again.
			newXmlProfileSectiontype.ParseLegacyData()
		End If
	End Sub
#End Region

	Protected Overrides Function CreateElement() As XElement
		' The Text child uses the same defaults as TextVariableTypeSection's own element, but has
		' no Id of its own.
		Dim result As XElement = <var:VariableType xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
		                             Id=<%= Guid.NewGuid.ToString() %>>
		                             <var:Text IsMultiline=<%= False.ToString(CultureInfo.InvariantCulture) %> Lines="1"/>
		                         </var:VariableType>
		Return result
	End Function
#End Region

#Region " PROPERTIES "
	''' <summary>
	''' Gets a value indicating the <see cref="VariableSection"/> that this section belongs to.
	''' </summary>
	Public ReadOnly Property Variable As VariableSection
		Get
			' CType throws if the parent is not a VariableSection, and gives Nothing when there is
			' no parent.
			Return CType(Parent, VariableSection)
		End Get
	End Property
#End Region

End Class
End Namespace
