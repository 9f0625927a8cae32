' WPF view for a DataColumnEditorPresenter whose Presenter property simply reads and writes
' DataContext, so every XAML binding in the view resolves against that presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(DataColumnEditorPresenter))>
Partial Public Class DataColumnEditorView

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
