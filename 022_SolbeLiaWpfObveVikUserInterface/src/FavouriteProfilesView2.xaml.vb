' Pairs a WPF view with FavouriteProfilesPresenter2 and stores the presenter as DataContext, which
' the view's bindings use as their source.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<[Represents](GetType(FavouriteProfilesPresenter2), Nothing)>
<Theme("Light"),
Theme("Dark")>
Public Class FavouriteProfilesView2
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
