' View registered under the "WorkerApplication" key for the application presenter, derived from
' Grid rather than UserControl. Like the add-in view, it registers licenses once in its shared
' constructor and turns F1 into a help request.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.Interfaces.Application


<Represents(GetType(SolbeLia.Interfaces.AutomateWorks.IAutomateWorksApplicationPresenter), "WorkerApplication")>
Partial Public Class WorkerApplicationView : Inherits Grid : Implements IView

#Region "Shared Constructor"

    Shared Sub New()
        Licenses.RegisterLicenses()
    End Sub

#End Region

#Region "Public Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Despite the name, Handles Me.KeyDown binds this handler to this view; keys other than F1 are
    ''' left unhandled so they keep routing.
    ''' </summary>
    Private Sub AddinApplicationView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F1 Then
            e.Handled = HelpServiceHelper.ShowHelp()
        Else
            e.Handled = False
        End If
    End Sub

#End Region

#Region "Public Members"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

End Class
