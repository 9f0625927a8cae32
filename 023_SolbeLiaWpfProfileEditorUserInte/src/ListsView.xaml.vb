' WPF view linked to ListsEditorPresenter through Represents, exposing the presenter as its
' DataContext so the XAML bindings target it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(ListsEditorPresenter))>
Partial Public Class ListsView

    Implements IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements IView.Presenter

        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

End Class
