' Built-in container for the profile's number generator sections, exposing them as a typed list
' and by reference through the default indexer. During legacy parsing it detaches its own element
' from its parent. It then turns each legacy child element into an XML-backed or vault-backed
' generator section, chosen by element name, before running the base legacy parsing.
Imports SolbeLia.NumberGenerator
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
	Public Class NumberGeneratorsSection
		Inherits BuiltinProfileSection

#Region "Properties"

		Public ReadOnly Property AllNumberGenerators As IEnumerable(Of NumberGeneratorSectionBase)
			Get
				Dim list As New List(Of NumberGeneratorSectionBase)

				For Each child As ProfileSection In Me.Children
					' DirectCast throws InvalidCastException if any child is not a
					' NumberGeneratorSectionBase.
					list.Add(DirectCast(child, NumberGeneratorSectionBase))
				Next

				Return list
			End Get
		End Property

		Default Public ReadOnly Property [GetGenerator](ByVal ref As [String]) As NumberGeneratorSectionBase
			Get
				Return Me.FindChild(Of NumberGeneratorSectionBase)(ref)
			End Get
		End Property

#End Region

		Friend Sub New()
		End Sub

		Friend Sub New(ByVal e As XElement)
			MyBase.New(e)
		End Sub

		Protected Overrides Sub ParseLegacyData()
			' Remove throws when the element has no parent, hence the check.
			If Me.Element.Parent IsNot Nothing Then
				Me.Element.Remove()
			End If

			Me.ParseLegacyData(Of NumberGeneratorSectionBase)(Element.Elements, "Connections",
									Function(ByVal e As XElement) As NumberGeneratorSectionBase
										Dim sectionId As String = e.Name.LocalName
										If sectionId = "XmlNumberGenerator" Then
											Return New XmlNumberGeneratorSection(e)
										ElseIf sectionId = "EpdmNumberGenerator" Then
											Return New EpdmNumberGeneratorSection(e)
										Else
											' Any other element name aborts the whole legacy
											' parse.
											Throw New InvalidOperationException("Unrecognized number generator type")
										End If
									End Function)
			MyBase.ParseLegacyData()
		End Sub

		Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
			Return <cw:NumberGenerators/>
		End Function

	End Class
End Namespace
