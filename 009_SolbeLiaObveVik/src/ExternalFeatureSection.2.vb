' Exposes the attribute overrides of an external feature, read from the prof:AttributeValue
' children of its element and paired with the section that each SectionRef names.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library.Xml
Imports <xmlns:prof="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Namespace SolbeLia.ObveVik
Partial Public MustInherit Class ExternalFeatureSection
	Inherits FeatureSection

    Friend ReadOnly Iterator Property AttributeOverrides As IEnumerable(Of ProfileSectionAttributeOverride)
        Get
            For Each childElement In Element.<prof:AttributeValue>
                Dim referencedSection = Root.FindChild(childElement.@SectionRef, False)
                ' A SectionRef that does not resolve under Root is skipped, so fewer overrides
                ' than children can come back; the lookup reruns on every enumeration.
                If (referencedSection IsNot Nothing) Then
                    Yield New ProfileSectionAttributeOverride(Me, referencedSection, childElement)
                End If
            Next
        End Get
    End Property
End Class
End Namespace
