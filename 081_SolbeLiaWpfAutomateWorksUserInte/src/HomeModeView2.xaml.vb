' Code-behind for the home-mode view bound to AutomateWorksHomeModePresenter, with Light and Dark
' themes. It only stores its presenter as the DataContext that the XAML binds to.
#Region " Imports "

Imports SolbeLia.AutomateWorks

#End Region 'Imports

<Interfaces.Application.Represents(GetType(AutomateWorksHomeModePresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class HomeModeView2
    Implements Interfaces.Application.IView

#Region " Constructor "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region " Presenter "

    Public Property Presenter() As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' DirectCast passes Nothing through but throws for a DataContext that is not a
            ' presenter.
            Return DirectCast(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Presenter

End Class
