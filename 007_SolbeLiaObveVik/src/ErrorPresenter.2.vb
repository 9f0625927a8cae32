' Wraps one ItemItemPresenter as a presenter of its own and exposes it with a sequence of error
' strings; the service container comes from the parent presenter, which may differ from the
' wrapped item.
Namespace SolbeLia.ObveVik
Public Class ErrorPresenter
    Inherits Library.PresenterBase
#Region "Constructor"

    Friend Sub New(parent As ItemItemPresenter, item As ItemItemPresenter)
        MyBase.New(parent.ServiceContainer)
        _item = item
    End Sub

#End Region

#Region "Properties"
    Private ReadOnly _item As ItemItemPresenter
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

#End Region

End Class
End Namespace
