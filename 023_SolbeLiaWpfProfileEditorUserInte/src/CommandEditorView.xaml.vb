' Backs the IView presenter with the WPF DataContext, making the presenter the binding source for
' this view.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Wpf.ProfileEditor.Icons

<Represents(GetType(CommandEditorPresenter))>
Public Class CommandEditorView
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' An unset DataContext gives Nothing, and a value that is not an IPresenter throws.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
