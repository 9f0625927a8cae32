' Pairs a WPF view with CopyModePresenter; the presenter lives in DataContext, so the view's
' bindings resolve against it.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(CopyModePresenter))>
<Theme("Light"),
Theme("Dark")>
Public Class CopyModeView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
