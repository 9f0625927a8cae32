' Lazily turns stored CreateSectionFeature elements into profile sections, attaching each under a
' definitions section and yielding it; nothing happens until the sequence is enumerated.
Imports SolbeLia.Interfaces.Application
Imports System.Reflection

Namespace SolbeLia.ObveVik
Partial Public Class SerializedProfileSection
    Implements IDragDropItem

    Public Iterator Function CreateProfileSections(ownerSection As ObveVikSection, Optional definitions As ProfileSection = Nothing) As IEnumerable(Of ProfileSection)
        Dim section As ConstructorInfo

        ' Without explicit definitions, new sections go under the owner's root Features section.
        If definitions Is Nothing Then
            definitions = ownerSection.RootSection.Features
        End If
        section = GetType(CreateSectionFeatureSection).GetConstructor(New Type() {GetType(XElement)})
        For Each xEx In _externalReferences
            ' The match is on the local name only, so the element's namespace is ignored.
            If xEx.Name.LocalName = "CreateSectionFeature" Then
                Dim proSec = CType(section.Invoke(New Object() {xEx}), ProfileSection)
                definitions.AddChild(proSec, Nothing)
                Yield proSec
            End If
        Next
    End Function

End Class
End Namespace
