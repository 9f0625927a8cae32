' Code-behind for the view that attributes tie to AvailableUpdatePresenter, with Light and Dark
' themes. It keeps its presenter as the WPF DataContext.
#Region " Imports "

Imports SolbeLia.AutomateWorks

#End Region 'Imports

<Interfaces.Application.Represents(GetType(AvailableUpdatePresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class AvailableUpdateView2
    Implements Interfaces.Application.IView

#Region " Constructor "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region " Presenter "

    ''' <summary>
    ''' The presenter lives in DataContext so that the XAML bindings resolve against it.
    ''' </summary>
    Public Property Presenter() As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' TryCast gives Nothing when DataContext is not a presenter, instead of throwing.
            Return TryCast(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Presenter

End Class
