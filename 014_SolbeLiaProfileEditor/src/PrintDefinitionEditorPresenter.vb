' Editor for a print definition's activity reference. It builds a selectable list from the
' profile's print activities, writes the chosen reference back on commit and rebuilds the list on
' revert.
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Public Class PrintDefinitionEditorPresenter
  Inherits EditorPresenter(Of PrintDefinitionSectionPresenter)

  Private _activity As SelectedSectionProperty(Of ActivitySection)
  Public ReadOnly Property Activity As SelectedSectionProperty(Of ActivitySection)
    Get
      Return _activity
    End Get
  End Property

  Friend Sub New(section As PrintDefinitionSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
    CreateProperties()
  End Sub


  Private Sub CreateProperties()
    _activity = New SelectedSectionProperty(Of ActivitySection)(AddressOf UserMadeChanges, AddressOf ProfileEditorModePresenter.RequestEditorForNewSection, SectionPresenter.Root.Profile.Root.Activities.Print)
    _activity.CreateSections(SectionPresenter.Section.ActivityRef)
    ' Each call replaces the property object, so bound views must be told to re-read Activity.
    OnPropertyChanged(New PropertyChangedEventArgs("Activity"))
  End Sub

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
    SectionPresenter.Section.ActivityRef = _activity.SelectedSectionRef

  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    ' Rebuilding from the section's ActivityRef, which only commit changes, discards the unsaved
    ' selection.
    CreateProperties()
  End Sub


End Class
