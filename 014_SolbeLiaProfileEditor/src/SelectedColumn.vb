' Selectable data-column entry that exposes the column's Id, while its Header shows the column's
' Name instead.
Imports SolbeLia.ObveVik

Public Class SelectedColumn
  Inherits SelectedSection(Of DataColumnSection)

  Friend Sub New(section As DataColumnSection)
    MyBase.New(section)
  End Sub

  Public ReadOnly Property Id As String
    Get
      Return Section.Id
    End Get
  End Property

  Public Overrides ReadOnly Property Header As String
    Get
      Return Section.Name
    End Get
  End Property

End Class
