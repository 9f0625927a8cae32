' Acts as the container for task definitions. CreateElement makes an empty Tasks element, and
' ParseLegacyData hands each EpdmTaskDefinition child to the base parser as an EpdmTaskSection
' before running the base step.
Imports SolbeLia.Library.Common
Imports System.Xml.Linq
Namespace SolbeLia.ObveVik
Public Class EpdmTasksSection : Inherits BuiltinProfileSection

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim task As XName = ns.GetName("EpdmTaskDefinition")

        ' The element is detached before its children are parsed. The Parent check is needed
        ' because XNode.Remove throws when there is no parent.
        If Me.Element.Parent IsNot Nothing Then Me.Element.Remove()

        Me.ParseLegacyData(Of EpdmTaskSection)(Me.Element.Elements(task), "EPDM Tasks", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd")
        Dim connections As XName = ns.GetName("Tasks")

        Dim n = New XElement(connections)
        n.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
        Return n
    End Function
End Class
End Namespace
