' Code-behind for the worker home view, registered for WorkerHomeModePresenter under
' WorkerApplication with Light and Dark themes, holding its presenter as the DataContext.
#Region " Imports "

Imports SolbeLia.AutomateWorks

#End Region 'Imports

<Interfaces.Application.Represents(GetType(WorkerHomeModePresenter), "WorkerApplication")>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class WorkerHomeModeView2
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
    ''' The presenter is the DataContext, so this view's XAML bindings resolve against it. The
    ''' getter's DirectCast throws for any other non-null object.
    ''' </summary>
    Public Property Presenter() As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DirectCast(DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Presenter

End Class
