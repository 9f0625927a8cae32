' Edits a print profile section with the generic editors and adjusts two of them. The command-line
' sleep relief time editor appears only when its value is positive. The default target directory
' editor is shown or hidden to follow the target directory selector, both on revert and on each
' change of the selector.
Imports SolbeLia.ObveVik
Imports System.Windows.Controls.Primitives

Public Class PrintProfileEditorPresenter
  Inherits GenericEditorPresenter(Of PrintProfileSectionPresenter)

  Friend Sub New(section As PrintProfileSectionPresenter, editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Protected Overrides Function IncludeEditor(editor As ProfileSectionPropertyEditorPresenter) As Boolean
    Select Case editor.Property.PropertyInfo.Name
      Case NameOf(BatchModeProfileSection.DefaultTargetDirectoryName)
        ' The editor is always made. Its visibility follows the selector, through RevertChanges
        ' and OnProfileEditorPropertyChanged.
        Return MyBase.IncludeEditor(editor)
      ' Decided from the value held when the editor is included: 0 or a negative value hides it,
      ' and 5 shows it. The property must be typed as Integer, or DirectCast throws.
      Case NameOf(BatchModeProfileSection.CommandLineSleepReliefTime)
        Return DirectCast(editor.Property, TypedProfileSectionProperty(Of Integer)).TypedValue > 0
      Case Else
        Return MyBase.IncludeEditor(editor)
    End Select
  End Function

  Protected Overrides Sub RevertChanges()
    ' Visibility is set after the base revert, from the selector's value at that point.
    MyBase.RevertChanges()
    Me(NameOf(BatchModeProfileSection.DefaultTargetDirectoryName)).IsVisible = Me.TypedEditor(Of Boolean)(NameOf(BatchModeProfileSection.ShowTargetDirectorySelector)). _
                                                TypedValue
  End Sub

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
  End Sub

  Friend Overrides Sub OnProfileEditorPropertyChanged(p As ProfileSectionProperty)
    Select Case p.PropertyInfo.Name
      Case NameOf(BatchModeProfileSection.ShowTargetDirectorySelector)
        ' Keeps the directory name editor in step with the selector before the base handles the
        ' change.
        Me(NameOf(BatchModeProfileSection.DefaultTargetDirectoryName)).IsVisible = Me.TypedEditor(Of Boolean)(NameOf(BatchModeProfileSection.ShowTargetDirectorySelector)).TypedValue
    End Select
    MyBase.OnProfileEditorPropertyChanged(p)
  End Sub
End Class
