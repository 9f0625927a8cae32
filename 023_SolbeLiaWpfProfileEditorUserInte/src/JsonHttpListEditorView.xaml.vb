' WPF view for a JsonHttpListEditorPresenter that keeps the presenter in DataContext, so assigning
' Presenter rebinds everything the XAML shows.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(JsonHttpListEditorPresenter))>
Partial Public Class JsonHttpListEditorView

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
