' Presenter that holds a row presenter, taking its service container from a parent presenter; its
' Errors sequence is always empty.
Namespace SolbeLia.ObveVik
Public Class ErrorPresenter
    Inherits Library.PresenterBase

    Friend Sub New(parent As ItemItemPresenter, item As ItemItemPresenter)
        ' Services come from the parent while Item keeps the second argument, so the two
        ' presenters may differ.
        MyBase.New(parent.ServiceContainer)
        _item = item
    End Sub

    Public ReadOnly Property Item As ItemItemPresenter
        Get
            Return _item
        End Get
    End Property

    Public ReadOnly Property Errors As IEnumerable(Of String)
        Get
            Return New String() {}
        End Get
    End Property

    Private _item As ItemItemPresenter
End Class
End Namespace
