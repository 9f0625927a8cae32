Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents a table type section.
''' </summary>
Public Class RegularListsSection
    Inherits ListTypeSection

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Friend Sub New()
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Parses the data in the warkspace data source section.
    ''' </summary>
    Protected Overrides Sub ParseLegacyData()

        ' The element is detached from its parent, when it has one, before its cw:List children
        ' are parsed.
        If Me.Element.Parent IsNot Nothing Then
            Me.Element.Remove()
        End If


        ' Each cw:List child becomes a RegularListSection under the name "Regular lists".
        Me.ParseLegacyData(Of RegularListSection)(
            Me.Element.<cw:List>,
            "Regular lists",
            Nothing)

        ' Need to make the database regenerate.
        Me.RootSection.Lists.ClearBase64Data()

        MyBase.ParseLegacyData()

    End Sub

    ''' <summary>
    ''' Creates the section's element.
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function CreateElement() As XElement

        ' The section is written as cw:ProfileDataSource.
        Dim e As XElement = <cw:ProfileDataSource/>

        Return e

    End Function

#End Region

End Class
End Namespace
