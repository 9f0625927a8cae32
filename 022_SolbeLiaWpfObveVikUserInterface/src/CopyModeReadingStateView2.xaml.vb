' Pairs a WPF view with CopyModeReadingStatePresenter, storing the presenter in DataContext so the
' view's bindings resolve against it.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(CopyModeReadingStatePresenter))>
<Theme("Light"),
Theme("Dark")>
Public Class CopyModeReadingStateView2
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
