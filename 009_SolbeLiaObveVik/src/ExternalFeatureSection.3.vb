' Exposes each AttributeValue child of this section's element as an override linking this section
' to the section its SectionRef names.
Namespace SolbeLia.ObveVik
    Public MustInherit Class ExternalFeatureSection
        Inherits FeatureSection

        Public ReadOnly Iterator Property AttributeOverrides As IEnumerable(Of ProfileSectionAttributeOverride)
            Get
                Dim xmlns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

                For Each attributeValueElement As XElement In Element.Elements(xmlns.GetName("AttributeValue"))
                    ' Unresolved SectionRef values are skipped, and because the property is an
                    ' iterator the lookups rerun on every enumeration.
                    Dim destination = Root.FindChild(attributeValueElement.@SectionRef, False)
                    If destination IsNot Nothing Then
                        Yield New ProfileSectionAttributeOverride(Me, destination, attributeValueElement)
                    End If
                Next
            End Get
        End Property

    End Class
End Namespace
