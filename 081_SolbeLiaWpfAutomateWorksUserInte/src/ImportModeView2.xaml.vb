' Code-behind for the import view, registered for ImportModePresenter under WorkerApplication with
' Light and Dark themes. The presenter is kept as DataContext for the XAML bindings.
#Region " Imports "

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

#End Region 'Imports

<Interfaces.Application.Represents(GetType(ImportModePresenter), "WorkerApplication")>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Partial Class ImportModeView2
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
    ''' Setting this replaces the DataContext, so the view's bindings re-evaluate against the new
    ''' presenter.
    ''' </summary>
    Public Property Presenter() As IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Presenter

End Class
