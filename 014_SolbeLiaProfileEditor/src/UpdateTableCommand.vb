' Enables updating the query table only while the editor's QueryString is non-empty. The
' constructor subscribes to the editor's PropertyChanged and evaluates the state at once, so the
' command starts out correct. The editor itself handles Executed.
Imports SolbeLia.Library
Imports SolbeLia.ObveVik
Imports System.ComponentModel

Public Class [UpdateTableCommand]
    Inherits CommandPresenterBase

    Private _editor As QueryListEditorPresenter

    Friend Sub New(editor As QueryListEditorPresenter)
        MyBase.New(editor.ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.RootSection.ListsSection.DatabaseConnectionSection.QueryListSection.UpdateTableCommand")
        Me._editor = editor
        ' The handler is never removed, so it lives as long as the editor.
        AddHandler Me._editor.PropertyChanged, AddressOf Me.EditorPropertyChanged
        Call Me.UpdateState()
    End Sub

    Public ReadOnly Property [Editor] As QueryListEditorPresenter
        Get
            Return Me._editor
        End Get
    End Property

    Private Sub UpdateState()
        If String.IsNullOrEmpty(Me._editor.QueryString) Then
            Me.CanExecute = False
        Else
            Me.CanExecute = True
        End If
    End Sub

    Private Sub EditorPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Dim propertyName As String = e.PropertyName
        ' Changes to any other editor property leave CanExecute unchanged.
        If propertyName = NameOf(Me._editor.QueryString) Then
            Me.UpdateState()
        End If
    End Sub

End Class
