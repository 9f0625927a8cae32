' Defines a project variable input section. It can be rebuilt from a parent and serialized data or
' from an existing element, or built blank, in which case CreateElement supplies a ProjectVariable
' element.
Namespace SolbeLia.ObveVik
    Public Class ProjectVariableSection
        Inherits VariableInputSection

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Public Sub New
        End Sub

        Protected Overrides Function CreateElement() As Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"

            Dim name = ns.GetName("ProjectVariable")

            Dim cwns As XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim cwnsName = cwns.GetName("cw")

            Dim result = New XElement(name)
            ' Each new element gets a fresh Guid string as its unqualified Id, so separately
            ' created project variables get distinct Ids.
            result.Add(New XAttribute(XNamespace.None.GetName("Id"), Guid.NewGuid.ToString))
            result.Add(New XAttribute(cwnsName, ns))

            Return result
        End Function

    End Class

End Namespace
