' WPF view tied to DatabaseConnectionEditorPresenter by the Represents attribute, holding that
' presenter as its DataContext so the XAML bindings read and update it directly.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(DatabaseConnectionEditorPresenter))>
Partial Public Class DatabaseConnectionEditorView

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
