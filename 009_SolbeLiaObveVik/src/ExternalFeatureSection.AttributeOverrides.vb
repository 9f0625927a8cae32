' Exposes the attribute-value overrides stored as AttributeValue children of this section's
' element. Each override is paired with the section its SectionRef names, found through
' Root.FindChild, and children whose reference resolves to nothing are skipped without error.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.Activities.Api
Imports <xmlns:prof="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class ExternalFeatureSection
    Inherits FeatureSection

    Public Iterator Function GetAttributeOverrides() As IEnumerable(Of ProfileSectionAttributeOverride)
        For Each attributeElement In Me.Element.<prof:AttributeValue>
            Dim section = Me.Root.FindChild(attributeElement.@SectionRef)
            If section IsNot Nothing Then
                Yield New ProfileSectionAttributeOverride(Me, section, attributeElement)
            End If
        Next
    End Function

End Class
End Namespace
