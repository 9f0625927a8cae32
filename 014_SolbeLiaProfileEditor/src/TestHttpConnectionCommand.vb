' Starts a connection test on its HTTP connection editor, and is enabled only when a test can
' start. It recomputes CanExecute once when created and again on the editor property changes it
' follows.
Imports System.ComponentModel

Imports SolbeLia.Library

Public Class TestHttpConnectionCommand
Inherits CommandPresenterBase

Private _editor As HttpConnectionEditorPresenter

Friend Sub New(editor As HttpConnectionEditorPresenter)
 MyBase.New(editor.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.HttpConnectionSection.TestConnectionCommand")
 _editor = editor
 AddHandler _editor.PropertyChanged, AddressOf EditorPropertyChanged
 UpdateState()
End Sub

Public ReadOnly Property Editor As HttpConnectionEditorPresenter
 Get
Return _editor
 End Get
End Property

Protected Overrides Sub DoExecute(parameter As Object)
 MyBase.DoExecute(parameter)
 Editor.BeginTestConnection()
End Sub

Private Sub UpdateState()
 ' Disabled while a test runs, so it cannot start another one, and disabled when BaseUrl is null
 ' or empty.
 If _editor.ConnectionTestStatus = ConnectionTestStatus.TestingConnection Then
CanExecute = False
Return
 End If
 If String.IsNullOrEmpty(_editor("BaseUrl").Value) Then
CanExecute = False
Return
 End If
 CanExecute = True
End Sub

Private Sub EditorPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
 Select Case e.PropertyName
' Only these two property names re-evaluate the state.
Case "ConnectionString", NameOf(_editor.ConnectionTestStatus)
  UpdateState()
 End Select
End Sub

End Class
