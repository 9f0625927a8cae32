' Defines the built-in container for item table sections; its legacy parsing turns older TableView
' child elements into ItemTableSection entries.
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.example/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class TableViewsSection
        Inherits BuiltinProfileSection

        Friend Sub New()
            MyBase.New()
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        ''' <summary>
        ''' Detaches its element from any parent first. It then parses the TableView children as
        ''' ItemTableSections under the label "Table views", before the base parsing runs.
        ''' </summary>
        Protected Overrides Sub ParseLegacyData()
            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If
            Me.ParseLegacyData(Of ItemTableSection)(Me.Element.Elements(GetXmlNamespace(cw) + "TableView"), "Table views", Nothing)
            MyBase.ParseLegacyData()
        End Sub
        Protected Overrides Function CreateElement() As XElement
            Return <cw:TableViews/>
        End Function
        Public Overrides Function ToString() As String
            ' Labels the section with its ModeSection ancestor, for example "Default / Table
            ' Views" for a mode displayed as Default.
            Return String.Format("{0} / Table Views", Me.FindParent(Of ModeSection)().DisplayName)
        End Function
    End Class
End Namespace
