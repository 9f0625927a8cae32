' User control tagged with Represents for FavouriteProfilesPresenter, with a second argument of
' Nothing, and with Theme "Classic". It loads its XAML and keeps the presenter in DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(FavouriteProfilesPresenter), Nothing), Theme("Classic")>
Public Class FavouriteProfilesView : Inherits UserControl : Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
