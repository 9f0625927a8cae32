' Defines the profile section for a top-level Excel variable target range. It reuses all behavior
' from ExcelTargetRangeLinkedVariableSection and only supplies the XML element that a newly
' created section starts from.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class ExcelTopLevelVariableTargetRangeSection
        Inherits ExcelTargetRangeLinkedVariableSection


        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim e = GetXmlNamespace(cw).GetName("ExcelTopLevelVariableTargetRange")
            ' Each new element gets a fresh GUID Id, so every new section starts with its own Id.
            Return New XElement(e,
                New XAttribute("Id", Guid.NewGuid.ToString()),
                New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw).NamespaceName))
        End Function

    End Class
End Namespace
