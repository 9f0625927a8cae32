' Defines a list container section whose legacy parsing turns its DataFolder child elements into
' DataFolderSection children, and which creates an empty Lists element when new.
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
      Me.ParseLegacyData(Of DataFolderSection)(Me.Element.<cw:DataFolder>, "Data Folders", Nothing)

      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim x = <cw:Lists>
              </cw:Lists>
      Return x
    End Function
  End Class
End Namespace
