' Container section for table exports. It adds no parsing of its own and only supplies the empty
' cw:Exports element a new container starts from, with the cw prefix declared on it.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class TableExportsSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Friend Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim e = GetXmlNamespace(cw).GetName("Exports")
            Return New XElement(e,
                                New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw).NamespaceName))
        End Function


    End Class
End Namespace
