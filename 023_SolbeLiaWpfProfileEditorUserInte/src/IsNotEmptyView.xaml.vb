' Holds its presenter as DataContext, making the presenter the binding source for this view.
Imports SolbeLia.Interfaces.Application

Public Class IsNotEmptyView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
