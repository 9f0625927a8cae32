' Acts as the container for command definitions. CreateElement makes an empty Commands element,
' and ParseLegacyData hands each EpdmCommandDefinition child to the base parser as an
' EpdmCommandSection before running the base step.
Imports SolbeLia.Library.Common
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik
Public Class EpdmCommandsSection : Inherits BuiltinProfileSection

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim command As XName = ns.GetName("EpdmCommandDefinition")

        ' Detaches this element from its document before its children are parsed. The Parent check
        ' is needed because XNode.Remove throws when the element has no parent.
        If Me.Element.Parent IsNot Nothing Then Me.Element.Remove()

        Me.ParseLegacyData(Of EpdmCommandSection)(Me.Element.Elements(command), "EPDM Commands", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim connections As XName = ns.GetName("Commands")

        Dim n = New XElement(connections)
        n.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
        Return n
    End Function

End Class
End Namespace
