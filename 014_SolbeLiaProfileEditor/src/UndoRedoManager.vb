''' <summary>
''' Exposes read-only CanUndo and CanRedo flags, whose private backing fields start as False. Each
''' flag has a matching change event, raised only through an overridable protected On method that
''' derived classes can call or extend.
''' </summary>
Public Class UndoRedoManager


    Private _canRedo As Boolean
    Private _canUndo As Boolean

    Public ReadOnly Property CanRedo As Boolean
        Get
            Return _canRedo
        End Get
    End Property

    Public ReadOnly Property CanUndo As Boolean
        Get
            Return _canUndo
        End Get
    End Property

    Public Event CanUndoChanged As EventHandler
    Protected Overridable Sub OnCanUndoChanged(e As EventArgs)
        RaiseEvent CanUndoChanged(Me, e)
    End Sub

    Public Event CanRedoChanged As EventHandler
    Protected Overridable Sub OnCanRedoChanged(e As EventArgs)
        RaiseEvent CanRedoChanged(Me, e)
    End Sub

End Class
