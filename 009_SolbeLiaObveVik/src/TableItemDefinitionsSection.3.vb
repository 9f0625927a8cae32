Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents the list of items that can be part of a table
''' </summary>
Public Class TableItemDefinitionsSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub

    Protected Overrides Sub ParseLegacyData()
        ' Only children named TableItemDefinitionSection in the profile namespace are matched;
        ' same-named elements without that namespace are not converted.
        ParseLegacyData(Of TableItemDefinitionSection)(Me.Element.Elements(ProfileSection.rootNameSpace + "TableItemDefinitionSection"), _
                                "Table Item Definitions", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Starts empty apart from the cw namespace declaration; definitions are added later as
        ' children.
        Dim root As XElement = <TableItems <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>/>
        Return root
    End Function

End Class
End Namespace
