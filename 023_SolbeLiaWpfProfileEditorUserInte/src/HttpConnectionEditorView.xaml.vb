' WPF view for an HttpConnectionEditorPresenter, marked with Represents, whose Presenter property
' is just the view's DataContext, the source of all its XAML bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(HttpConnectionEditorPresenter))>
Partial Public Class HttpConnectionEditorView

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
