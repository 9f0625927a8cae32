' Pairs a WPF view with AvailableModePresenter and stores that presenter as the view's
' DataContext, the source its bindings read.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<Represents(GetType(AvailableModePresenter), Nothing)>
<Theme("Light"),
Theme("Dark")>
Public Class AvailableModeView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' CType throws on a non-presenter DataContext.
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

End Class
