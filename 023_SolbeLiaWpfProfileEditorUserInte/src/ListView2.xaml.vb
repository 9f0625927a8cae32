' WPF view that holds its presenter as DataContext. Unlike the editor views, it has no Represents
' or Theme attributes.
Imports SolbeLia.Interfaces.Application

Public Class ListView2
Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
