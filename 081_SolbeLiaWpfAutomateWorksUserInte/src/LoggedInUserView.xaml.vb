' View for LoggedInUserPresenter whose two link handlers hand a target to Process.Start: one uses
' the URI from the navigation request, the other uses the registration path from the presenter's
' worker application. The Presenter getter uses TryCast, so a DataContext of another type gives
' Nothing instead of throwing.
Imports System.Diagnostics
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks

''' <summary>
''' Interaction logic for LoggedInUserView.xaml
''' </summary>
<RepresentsAttribute(GetType(LoggedInUserPresenter))> _
Public Class LoggedInUserView
    Implements IView

#Region " Constructor "

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region

#Region " Properties "

    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return TryCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub Hyperlink_RequestNavigate(ByVal sender As Object, ByVal e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' Setting Handled keeps the navigation request from being processed any further.
        Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
        e.Handled = True
    End Sub

    Private Sub Hyperlink_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Process.Start(DirectCast(Me.Presenter, LoggedInUserPresenter).WorkerApplication.ServerInfo.RegistrationPath)
        e.Handled = True
    End Sub

#End Region

End Class
