Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Library.Common
Imports SolbeLia.Wpf.AutomateWorks.Icons
Imports QuaneniaSoftware.Shared.Wpf
Imports System.Windows.Input

''' <summary>
''' Interaction logic for AddinApplicationView2.xaml
''' </summary>
<Represents(GetType(IAutomateWorksApplicationPresenter), "AddIn")> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class AddinApplicationView2 : Inherits System.Windows.Controls.UserControl : Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' The shared constructor runs once, before the first instance is built, so licences are
    ''' registered before any InitializeComponent call creates controls.
    ''' </summary>
    Shared Sub New()
        'HACK: Try to get these registered before anything else
        Licenses.RegisterLicenses()
    End Sub

#Region "IView Interface"

    ''' <summary>
    ''' Assigning DataContext makes the presenter the binding source. Reading it gives Nothing
    ''' when DataContext is not an IPresenter.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' F1 is marked handled only when ShowHelp returns True. If no help is shown, the key keeps
    ''' routing to parent elements.
    ''' </summary>
    Private Sub AddinApplicationView_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.Key = Key.F1 Then
            'This catches the F1 key and supplies the help for the addin (if it exists)
            e.Handled = HelpServiceHelper.ShowHelp()
        Else
            ' Other keys are left unhandled so normal key routing continues.
            e.Handled = False
        End If

    End Sub


#End Region

End Class
