' Base editor presenter for table sections. On top of the generic revert, it tells bindings that
' Commands changed.
Imports System.ComponentModel

Public MustInherit Class TableEditorPresenter(Of T As ObveVik.TableSectionBase)
  Inherits GenericEditorPresenter(Of TableSectionPresenter(Of T))
  Friend Sub New(section As TableSectionPresenter(Of T), editorClosed As ObveVik.EditorClosedDelegate)
    MyBase.New(section, editorClosed)
  End Sub

  Protected Overrides Sub CommitChanges()
    MyBase.CommitChanges()
  End Sub

  Protected Overrides Sub RevertChanges()
    MyBase.RevertChanges()
    ' Raised after the base revert, so listeners read the reverted state.
    OnPropertyChanged(New PropertyChangedEventArgs("Commands"))
  End Sub

End Class
