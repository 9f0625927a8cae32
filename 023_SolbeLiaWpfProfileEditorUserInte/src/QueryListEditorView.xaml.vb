' WPF view for a QueryListEditorPresenter that uses the view's DataContext as the presenter store,
' giving the XAML bindings their source.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(QueryListEditorPresenter))>
Partial Public Class QueryListEditorView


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
