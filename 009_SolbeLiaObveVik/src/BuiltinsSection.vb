' Built-in section for the BuiltIns element; its legacy upgrade strips DisplayName and passes
' PresetMacros, labelled "Preset Macros" with type MacrosSection, to ParseLegacySectionValue.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik


Partial Public Class BuiltinsSection
    Inherits BuiltInProfileSection

    Friend Sub New()
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement

        Return New XElement( XNamespace.Get( ProfileXmlSchemas.Xmlns ).GetName( "BuiltIns" ) , _
                              New XAttribute( XNamespace.Xmlns.GetName( "cw" ) , ProfileXmlSchemas.Xmlns ) )

    End Function

    Protected Overrides Sub ParseLegacyData()
        ' DisplayName is removed first, so no later step, including the base ParseLegacyData, sees
        ' it.
        If Element.Attribute( "DisplayName" ) IsNot Nothing Then Element.Attribute( "DisplayName" ).Remove()

        ParseLegacySectionValue(XNamespace.Get("").GetName("PresetMacros"), "Preset Macros", GetType(MacrosSection))

        MyBase.ParseLegacyData()

    End Sub

End Class

End Namespace
