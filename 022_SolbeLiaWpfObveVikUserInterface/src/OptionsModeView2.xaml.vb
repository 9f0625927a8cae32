' Pairs a WPF view with OptionsModePresenter; the Presenter property is a typed wrapper over the
' control's DataContext.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(OptionsModePresenter))>
<Theme("Light"),
Theme("Dark")>
Public Class OptionsModeView2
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
