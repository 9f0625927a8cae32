' Built-in section for the Interfaces element: instances come from an existing XElement or from
' inside the class, and a new element gets only the cw declaration, no Id.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Partial Public Class BuilInterfacesSection
    Inherits BuiltInProfileSection

    Private Sub New()
    End Sub

    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement

        Return New XElement( XNamespace.Get( ProfileXmlSchemas.Xmlns ).GetName( "Interfaces" ) , _
                              New XAttribute( XNamespace.Xmlns.GetName( "cw" ) , ProfileXmlSchemas.Xmlns ) )

    End Function

End Class

End Namespace
