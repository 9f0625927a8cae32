' Defines the list container for data folders, written as cw:Lists. Legacy parsing reads its
' cw:DataFolder children as folder sections, then runs the base list parsing.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class FileListsSection
        Inherits ListTypeSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()

        End Sub

        Protected Overrides Sub ParseLegacyData()
            ParseLegacyData(Of DataFolderSection)(Element.<cw:DataFolder>, "Data Folders", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:Lists/>
        End Function
    End Class
End Namespace
