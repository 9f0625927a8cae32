' Defines a user-defined section that names a PDF file by Path and holds an InsertOrder setting. A
' dedicated constructor accepts a CombinedPdfOutputSection as parent. FullPath turns a relative
' Path into one anchored at the profile's directory.
Imports System.IO
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class PdfFileSection
  Inherits UserDefinedProfileSection

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Public Sub New(parent As CombinedPdfOutputSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  <IsEditableProperty()>
  <PropertyCategory("General")>
  Public Property Path As String
    Get
      Return Me.[Property]("Path").Value
    End Get
    Set(value As String)
      Me.[Property]("Path").Value = value
    End Set
  End Property

  <PropertyCategory("General")>
  <IsEditableProperty()>
  Public Property InsertOrder As InsertOrder
    Get
      Return Me.TypedProperty(Of InsertOrder)("InsertOrder").TypedValue
    End Get
    Set(value As InsertOrder)
      Me.TypedProperty(Of InsertOrder)("InsertOrder").TypedValue = value
    End Set
  End Property

  Public ReadOnly Property FullPath As String
    Get
      ' Rooted paths are returned as given. For example, "cover.pdf" with profile directory
      ' "Profiles" becomes "Profiles\cover.pdf", while "D:\x.pdf" is unchanged.
      If System.IO.Path.IsPathRooted(Path) Then Return Path

      Return System.IO.Path.Combine(RootSection.Profile.DirectoryName, Path)
    End Get

  End Property

  Protected Overrides Function CreateElement() As XElement
    Return <cw:PdfFile Id=<%= Guid.NewGuid.ToString %>/>
  End Function

End Class
End Namespace
