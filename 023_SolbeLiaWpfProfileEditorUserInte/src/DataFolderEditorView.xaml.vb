' WPF view for a DataFolderEditorPresenter that stores its presenter in DataContext, making it the
' source for the view's XAML bindings; reading Presenter converts DataContext back.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(DataFolderEditorPresenter))>
Partial Public Class DataFolderEditorView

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
