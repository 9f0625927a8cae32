' Editor view bound to TabsEditorPresenter for Light and Dark themes, storing its presenter as the
' WPF DataContext used by bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(TabsEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class TabsView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DirectCast throws if DataContext holds a non-presenter object.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
