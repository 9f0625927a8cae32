' Wraps the elements of a copy, export and print profile as sections in a tree. Each mode section
' walks its own XML element, creates one definition section for each matching definition child,
' and then lets the base class add its own children. A definition section either wraps an existing
' element or supplies a default one from CreateElement, and exposes the ActivityRef attribute as a
' read-write property. Copy definitions also hold file naming rules and project variables as
' nested elements, each wrapped by its own section.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class CopyDocumentDefinitionSection
	Inherits XmlElementSection
	Sub New(ByVal parent As ProfileSection)
		MyBase.New(parent)
	End Sub
	Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Protected Overrides Function CreateElement() As XElement
		Dim root As XElement
		' The default element uses the placeholder Id "TempId" and an empty ActivityRef, and
		' includes both nested containers so the lookups in CreateSections can find them.
		root = <cw:CopyDefinition Id="TempId" ActivityRef="">
				   <cw:FileNamingRules/>
				   <cw:ProjectVariables/>
			   </cw:CopyDefinition>
		Return root
	End Function

	Public Property ActivityRef() As String
		Get
			' The getter returns Nothing when the attribute is absent; assigning Nothing in the
			' setter removes the attribute instead of writing an empty value.
			Return Element.@ActivityRef
		End Get
		Set(value As String)
			Element.@ActivityRef = value
		End Set
	End Property

	Private Sub CreateSections()
		' First throws if the child is missing, so the wrapped element must contain both
		' FileNamingRules and ProjectVariables.
		AddChild(New CopyDocumentDefinitionFileNamesSection(Me, Element.<cw:FileNamingRules>.First), -1)
		AddChild(New CopyDocumentDefinitionProjectVariablesSection(Me, Element.<cw:ProjectVariables>.First), -1)
	End Sub
End Class

Public Class CopyDocumentDefinitionFileNamesSection
	Inherits XmlElementSection
	Friend Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Protected Overrides Function CreateElement() As XElement
		' This section is only built around an existing element, so there is no default element to
		' supply.
		Return Nothing
	End Function
End Class

Public Class CopyDocumentDefinitionProjectVariablesSection
	Inherits XmlElementSection
	Friend Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Protected Overrides Function CreateElement() As XElement
		Return Nothing
	End Function
End Class

Public Class CopyModeSection
	Inherits ModeSection
	Friend Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Public Overloads Overrides Sub CreateChildren()
		' Definition sections are added in document order, ahead of any children the base class
		' adds; an element with no CopyDefinition children adds none.
		For Each documentDefinition In Element.<cw:CopyDefinition>
			AddChild(New CopyDocumentDefinitionSection(Me, documentDefinition), -1)
		Next
		MyBase.CreateChildren()
	End Sub
End Class

Public Class ExportDefinitionSection
	Inherits XmlElementSection
	Sub New(ByVal parent As ProfileSection)
		MyBase.New(parent)
	End Sub
	Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Protected Overrides Function CreateElement() As XElement
		Dim root As XElement
		root = <cw:ExportDefinition Id="TempId" ActivityRef="">
			   </cw:ExportDefinition>
		Return root
	End Function

	Public Property ActivityRef() As String
		Get
			Return Element.@ActivityRef
		End Get
		Set(value As String)
			Element.@ActivityRef = value
		End Set
	End Property
End Class

Public Class ExportModeSection
	Inherits ModeSection
	Friend Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Public Overloads Overrides Sub CreateChildren()
		' As in copy mode, there is one section per ExportDefinition, added before the base
		' class's children.
		For Each documentDefinition In Element.<cw:ExportDefinition>
			AddChild(New ExportDefinitionSection(Me, documentDefinition), -1)
		Next
		MyBase.CreateChildren()
	End Sub
End Class

Public Class PrintDefinitionSection
	Inherits XmlElementSection
	Sub New(ByVal parent As ProfileSection)
		MyBase.New(parent)
	End Sub
	Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Protected Overrides Function CreateElement() As XElement
		Dim root As XElement
		root = <cw:PrintDefinition Id="TempId" ActivityRef="">
			   </cw:PrintDefinition>
		Return root
	End Function

	Public Property ActivityRef() As String
		Get
			Return Element.@ActivityRef
		End Get
		Set(value As String)
			Element.@ActivityRef = value
		End Set
	End Property
End Class

Public Class PrintModeSection
	Inherits ModeSection
	Friend Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
		MyBase.New(parent, e)
	End Sub

	Public Overloads Overrides Sub CreateChildren()
		' There is one section per PrintDefinition, added before the base class's children.
		For Each documentDefinition In Element.<cw:PrintDefinition>
			AddChild(New PrintDefinitionSection(Me, documentDefinition), -1)
		Next
		MyBase.CreateChildren()
	End Sub
End Class
End Namespace
