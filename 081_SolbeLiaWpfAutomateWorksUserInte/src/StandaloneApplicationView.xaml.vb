' Root grid view for the application presenter under the "StandaloneApplication" key; it registers
' licenses once for the type and maps F1 to the help service.
Imports System.ComponentModel.Composition
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Aga.Controls.Tree
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

''' <summary>
''' Interaction logic for StandaloneApplicationView.xaml
''' </summary>
<Represents(GetType(IAutomateWorksApplicationPresenter), "StandaloneApplication")>
Public Class StandaloneApplicationView
    Inherits Grid
    Implements IView


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property


    Shared Sub New()
        ' The shared constructor runs once, before any instance is created, so registration
        ' precedes InitializeComponent in every instance.
        Licenses.RegisterLicenses()
    End Sub


    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub AddinApplicationView_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F1 Then
            ' Handled mirrors what ShowHelp returns, so F1 keeps routing when no help was shown.
            e.Handled = HelpServiceHelper.ShowHelp()
        Else
            e.Handled = False
        End If
    End Sub
End Class
