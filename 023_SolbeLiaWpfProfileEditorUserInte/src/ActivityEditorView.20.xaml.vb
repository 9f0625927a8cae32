' WPF view code-behind that keeps its presenter as the DataContext, which bindings in its markup
' use as their source.
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(ActivityEditor))> Public Class ActivityEditorView
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' Private, so callers reach the presenter only through an IView reference and not through the
    ''' view class itself.
    ''' </summary>
    Private Property IView_Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

End Class
