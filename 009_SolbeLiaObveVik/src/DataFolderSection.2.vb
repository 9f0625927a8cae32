' Defines a data-source section for a folder of data files, stored as a DataFolder element in the
' ObveVik profile namespace. A new section creates that element with a fresh GUID as its Id.
' ParseLegacyData passes each child element to a factory that builds a text or XML file section,
' then lets the base class finish. The folder itself is kept as a typed DirectoryInfo property.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class DataFolderSection
    Inherits DataSourceSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub


    Public Sub New()

    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim x = <cw:DataFolder Id=<%= Guid.NewGuid.ToString %>>
              </cw:DataFolder>
      Return x
    End Function

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' Every child element is passed to the factory, not only TextFile and XmlFile, so any other
      ' element name makes parsing throw.
      Me.ParseLegacyData(Of DataFileSection)(Me.Element.Elements(), "Data files",
                                             Function(e As XElement) As DataFileSection
                                               Select Case e.Name.LocalName
                                                 Case "TextFile"
                                                   Return New TextFileSection(e)
                                                 Case "XmlFile"
                                                   Return New XmlFileSection(e)
                                                 Case Else
                                                   Throw New InvalidOperationException($"Invalid data file type: {e.Name.LocalName}")
                                               End Select
                                             End Function)

      MyBase.ParseLegacyData()
    End Sub

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Path As IO.DirectoryInfo
      Get
        ' TypedProperty looks the value up by the string key "Path", so the key and the property
        ' name must stay in step.
        Return TypedProperty(Of IO.DirectoryInfo)("Path").TypedValue
      End Get
      Set(value As IO.DirectoryInfo)
        TypedProperty(Of IO.DirectoryInfo)("Path").TypedValue = value
      End Set
    End Property

  End Class
End Namespace
