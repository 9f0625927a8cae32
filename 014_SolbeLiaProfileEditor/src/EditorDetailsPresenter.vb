' Gives editor detail presenters a typed link to their owning editor, plus empty revert and commit
' hooks for subclasses and a way to report user edits upward.
Imports SolbeLia.Library

Public MustInherit Class EditorDetailsPresenter(Of T As EditorPresenter)
    Inherits PresenterBase
    Private _parent As T

    Friend Sub New(parent As T)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
    End Sub

    Public ReadOnly Property Parent As T
        Get
            Return _parent
        End Get
    End Property
    Friend Overridable Sub RevertChanges()

    End Sub
    Friend Overridable Sub CommitChanges()

    End Sub
    Friend Sub UserMadeChanges()
        Parent.UserMadeChanges()

    End Sub

End Class
