' Selectable activity entry whose Header shows the activity's Name, while DisplayName exposes its
' Id.
Imports SolbeLia.ObveVik

Public Class SelectedActivity
  Inherits SelectedSection(Of ActivitySection)

  Friend Sub New(section As ActivitySection)
    MyBase.New(section)
  End Sub

  Public Overrides ReadOnly Property Header As String
    Get
      Return Section.Name
    End Get
  End Property

  Public ReadOnly Property DisplayName As String
    Get
      Return Section.Id
    End Get
  End Property

End Class
