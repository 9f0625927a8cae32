' Wraps a pair of delegates as an undo unit and runs them around the base child handling, so that
' undo mirrors do.
Namespace SolbeLia.Library.Application
Public Class CallbackUndoUnit
    Inherits UndoUnitBase

    Private _do As Action
    Private _undo As Action

    Public Sub New(targetObject As Object, name As String, [do] As Action, undo As Action)
        MyBase.New(targetObject, name)
        _do = [do]
        _undo = undo
    End Sub

    Public Overrides Sub [Do]()
        _do()
        MyBase.Do()
    End Sub

    Public Overrides Sub Undo()
        ' Children are undone before the undo callback runs, which is the reverse of Do, where the
        ' callback runs first.
        MyBase.Undo()
        _undo()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _do = Nothing
        _undo = Nothing
    End Sub

End Class
End Namespace
