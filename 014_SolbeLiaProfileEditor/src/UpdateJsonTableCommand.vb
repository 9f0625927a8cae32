' Asks its JSON list editor to reread the table, which the editor does in its handler for the
' Executed event. The command is enabled only while Path is non-empty.
Imports System.ComponentModel

Imports SolbeLia.Library

Public Class UpdateJsonTableCommand
Inherits CommandPresenterBase

Private _editor As JsonHttpListEditorPresenter

Friend Sub New(editor As JsonHttpListEditorPresenter)
 MyBase.New(editor.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.JsonHttpListSection.UpdateTableCommand")
 _editor = editor
 AddHandler _editor.PropertyChanged, AddressOf EditorPropertyChanged
 UpdateState()
End Sub

Public ReadOnly Property Editor As JsonHttpListEditorPresenter
 Get
Return _editor
 End Get
End Property

Private Sub UpdateState()
 ' Re-evaluated on each Path change, so clearing the path disables the command at once.
 If String.IsNullOrEmpty(_editor.Path) Then
CanExecute = False
Return
 End If
 CanExecute = True
End Sub

Private Sub EditorPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
 Select Case e.PropertyName
Case NameOf(_editor.Path)
  UpdateState()
 End Select
End Sub

End Class
