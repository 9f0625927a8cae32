' Container section for table item definitions. When legacy data is parsed, each
' cw:TableItemDefinitionSection child becomes a TableItemDefinitionSection, and new containers
' start as an empty cw:TableItems element. CreateDummyItemDefinition adds at most one placeholder
' definition per container instance and hands back that same one on every call.
Imports SolbeLia.ObveVik.Expressions
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class TableItemDefinitionsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Private _dummyDefinition As TableItemDefinitionSection
        ''' <summary>
        ''' The first call adds the child and names it. If FindParent returns a
        ''' PropertiesModeSection, the child also gets that section's unclassified classification;
        ''' otherwise Classification is left unset. The field is never cleared, so later calls
        ''' return the same child.
        ''' </summary>
        Public Function CreateDummyItemDefinition() As TableItemDefinitionSection
            If _dummyDefinition Is Nothing Then
                _dummyDefinition = AddChild(Of TableItemDefinitionSection)(Nothing, Nothing, Nothing)
                _dummyDefinition.Name = "Dummy item definition"
                Dim propertiesMode = FindParent(Of PropertiesModeSection)()
                If propertiesMode IsNot Nothing Then
                    _dummyDefinition.Classification = propertiesMode.Classifications.UnclassifiedClassification
                End If
            End If

            Return _dummyDefinition
        End Function

        Protected Overrides Sub ParseLegacyData()
            Dim tableItemDefinitionName = GetXmlNamespace(cw).GetName("TableItemDefinitionSection")
            ' Guarded because XNode.Remove throws on an element with no parent. The element is
            ' detached before its children are parsed.
            If Element.Parent IsNot Nothing Then Element.Remove()
            ParseLegacyData(Of TableItemDefinitionSection)(Element.Elements(tableItemDefinitionName), "Table Item Definitions", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim e = GetXmlNamespace(cw).GetName("TableItems")
            Return New XElement(e,
                                New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw).NamespaceName))
        End Function

    End Class
End Namespace
