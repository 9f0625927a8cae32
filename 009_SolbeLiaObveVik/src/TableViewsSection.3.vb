' Defines the built-in container section for table views. During legacy parsing it detaches its
' own element, then converts each TableView child element into an ItemTableSection under the label
' "Table views". ToString names it after the enclosing ModeSection.
Imports System.ComponentModel
Imports System.Xml.Linq

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Public Class TableViewsSection
    Inherits BuiltinProfileSection

    Friend Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Overrides Sub ParseLegacyData()
        Dim tableViewName = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("TableView")
        ' Detaching the element leaves its child elements in place, so the conversion below still
        ' reads them.
        If Me.Element.Parent IsNot Nothing Then Me.Element.Remove()

        ' Only TableView elements in the profile schema namespace are converted.
        ParseLegacyData(Of ItemTableSection)(Me.Element.Elements(tableViewName), "Table views", Nothing)

        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
        Return <cw:TableViews xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"></cw:TableViews>
    End Function

    Public Overrides Function ToString() As String
        ' Unlike GroupBoxSection.ToString, there is no check for a missing ModeSection ancestor
        ' before DisplayName is read.
        Return String.Format("{0} / Table Views", Me.FindParent(Of ModeSection)().DisplayName)
    End Function
End Class
End Namespace
