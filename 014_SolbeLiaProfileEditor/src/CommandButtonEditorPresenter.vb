' Editor presenter for a command-button section that also exposes the classification the button is
' used in, as a list of zero or one entry.
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Public Class CommandButtonEditorPresenter
  Inherits GenericEditorPresenter(Of CommandButtonSectionPresenter)

  Friend Sub New(section As CommandButtonSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Friend Overrides Sub OnProfileEditorPropertyChanged(p As ProfileSectionProperty)
    ' A Classification change also changes UsedInClassifications, so bindings to it are told
    ' before the base handles the change.
    If p.PropertyInfo.Name = "Classification" Then
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(UsedInClassifications)))
    End If
    MyBase.OnProfileEditorPropertyChanged(p)
  End Sub

  Public ReadOnly Property UsedInClassifications As IEnumerable(Of ClassificationSectionBase)
    Get
      If SectionPresenter.Section.Classification Is Nothing Then
        Return {}
      Else
        Return {SectionPresenter.Section.Classification}
      End If
    End Get
  End Property

End Class
