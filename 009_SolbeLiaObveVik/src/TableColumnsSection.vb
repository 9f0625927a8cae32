' Container section for a table's variable columns. A new container starts as an empty cw:Columns
' element. When legacy data is parsed, each cw:VariableColumn child becomes a
' VariableColumnSection before the base class finishes parsing.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class TableColumnsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Sub ParseLegacyData()
            Dim variableColumnName = GetXmlNamespace(cw).GetName("VariableColumn")
            ' The guard is needed because XNode.Remove throws when the element has no parent. The
            ' element is detached before its children are parsed.
            If Element.Parent IsNot Nothing Then Element.Remove()
            ParseLegacyData(Of VariableColumnSection)(Element.Elements(variableColumnName), "Variable columns", Nothing)
            MyBase.ParseLegacyData()
        End Sub


        Protected Overrides Function CreateElement() As XElement
            Dim e = GetXmlNamespace(cw).GetName("Columns")
            Return New XElement(e,
                                New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw).NamespaceName))
        End Function


    End Class
End Namespace
