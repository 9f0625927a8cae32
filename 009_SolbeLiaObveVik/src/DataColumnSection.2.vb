' Declares a section type, marked with ListSection as its parent section type, that adds nothing
' to DataColumnSectionBase and only forwards each of its three constructors to it.
Namespace SolbeLia.ObveVik
  <ParentSectionType(GetType(ListSection))>
  Public Class DataColumnSection
    Inherits DataColumnSectionBase

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

  End Class
End Namespace
