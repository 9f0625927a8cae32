Namespace SolbeLia.ObveVik
''' <summary>
''' A class that represents the list of item references that can be used on a table
''' </summary>
Public Class TableItemReferencesSection
    Inherits BuiltinProfileSection

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()

    End Sub


    Protected Overrides Sub ParseLegacyData()
        ' Matches only TableItemReferenceDefinitionSection children in the profile namespace; each
        ' becomes a TableItemReferenceDefinitionSection titled "Table item references".
        ParseLegacyData(Of TableItemReferenceDefinitionSection)(Me.Element.Elements(ProfileSection.rootNameSpace + "TableItemReferenceDefinitionSection"), _
                                "Table item references", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Starts empty apart from the cw namespace declaration, so new reference definitions carry
        ' the cw prefix.
        Dim root As XElement = <TableItemReferences <%= New XAttribute(XNamespace.Xmlns + "cw", ProfileSection.rootNameSpace.NamespaceName) %>/>
        Return root
    End Function

End Class
End Namespace
