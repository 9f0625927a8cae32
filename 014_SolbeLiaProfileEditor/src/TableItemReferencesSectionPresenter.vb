' Presents the container of table item references. It hides the container whenever it has no
' children and shows it otherwise, both on first display and on every visibility update. It sets
' no header text of its own and edits through TableItemReferencesEditorPresenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

Public Class TableItemReferencesSectionPresenter
  Inherits ProfileSectionPresenter(Of TableItemReferencesSection)

  Public Sub New(serviceContainer As IServiceContainer, section As TableItemReferencesSection)
    MyBase.New(serviceContainer, section)
  End Sub

#Region "Methods"

  Public Overrides Function CreateEditor(editorClosed As EditorClosedDelegate, hideAdvancedSettings As Boolean) As EditorPresenter
    Return New TableItemReferencesEditorPresenter(Me, editorClosed)
  End Function

  Friend Overrides Sub UpdateHeader()
    ' Nothing here
  End Sub

  ''' <summary>
  ''' Initial visibility is judged from the section passed in, while UpdateVisibility reads the
  ''' presenter's own Section. Both apply the same rule: an empty section is hidden.
  ''' </summary>
  Protected Overrides Function GetInitialVisibility(section As ProfileSection) As ProfileSectionVisibility
    If section.Children.Count = 0 Then
      Return ProfileSectionVisibility.Hidden
    Else
      Return ProfileSectionVisibility.Visible
    End If
  End Function

#End Region

  Public Overrides Sub UpdateVisibility()
    If Section.Children.Count = 0 Then
      Visibility = ProfileSectionVisibility.Hidden
    Else
      Visibility = ProfileSectionVisibility.Visible
    End If
  End Sub
End Class
