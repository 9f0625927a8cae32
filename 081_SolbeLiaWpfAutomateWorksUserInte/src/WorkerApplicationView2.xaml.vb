' Top-level WPF view for the application presenter under the WorkerApplication key. It registers
' licenses once per type and routes F1 to the help service.
Imports System.Windows.Input
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

<Represents(GetType(IAutomateWorksApplicationPresenter), "WorkerApplication")>
<Theme("Light")>
<Theme("Dark")>
Public Class WorkerApplicationView2
    Implements IView

    Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs once per type, before the first WorkerApplicationView2 is built.
    ''' </summary>
    Shared Sub New()
        Licenses.RegisterLicenses()
    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub AddinApplicationView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F1 Then
            e.Handled = HelpServiceHelper.ShowHelp()
        Else
            ' Keys other than F1 are left unhandled for other handlers.
            e.Handled = False
        End If
    End Sub

End Class
