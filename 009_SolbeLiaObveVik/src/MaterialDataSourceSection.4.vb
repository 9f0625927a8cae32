' Wraps a cw:MaterialDataSource element in the profile tree and turns its MaterialList children
' into list sections.
Imports System.Xml.Linq, SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class MaterialDataSourceSection
    Inherits DataSourceSection

    Public Sub New(parent As MaterialListsSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ProfileSection)
        MyBase.New(parent)
    End Sub

    Public Sub New(parent As ProfileSection, e As XElement)
        MyBase.New(parent, e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
        ' A new section starts from an element whose Id attribute is the literal TempId.
        Dim result As XElement = <cw:MaterialDataSource Id="TempId"/>
        Return result
    End Function


#Region "Children"

    Public Overrides Sub CreateChildren()
        ' Matches on local name only, so the namespace is ignored; any other child element is
        ' skipped, and matches are appended in document order.
        For Each childElement In Element.Elements
            Select Case childElement.Name.LocalName
                Case "MaterialList"
                    AddChild(New MaterialListSection(Me, childElement), -1)
            End Select
        Next
        MyBase.CreateChildren()
    End Sub

#End Region

End Class
End Namespace
