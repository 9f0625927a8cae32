Imports SolbeLia.Library

''' <summary>
''' Activates an editor opened for a result.
''' </summary>
Public Class ActivateEditorCommand
    Inherits CommandPresenterBase

    Private ReadOnly _editor As EditorPresenter

    Friend Sub New(editor As EditorPresenter)
        MyBase.New(editor.ServiceContainer)
        _editor = editor
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        _editor.TryActivate()
    End Sub
End Class

''' <summary>
''' Commits the editor's changes and closes it.
''' </summary>
Public Class CloseEditorCommand
    Inherits CommandPresenterBase

    Private ReadOnly _editor As EditorPresenter

    Friend Sub New(editor As EditorPresenter)
        MyBase.New(editor.ServiceContainer)
        _editor = editor
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        _editor.Close()
    End Sub
End Class

''' <summary>
''' Reverts the editor's changes and closes it.
''' </summary>
Public Class CancelEditorCommand
    Inherits CommandPresenterBase

    Private ReadOnly _editor As EditorPresenter

    Friend Sub New(editor As EditorPresenter)
        MyBase.New(editor.ServiceContainer)
        _editor = editor
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
        _editor.Cancel()
    End Sub
End Class
