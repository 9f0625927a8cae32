' Code-behind for a themed WPF view of the logged-in user, whose presenter lives in the
' DataContext. Both hyperlink handlers pass a target to the operating system through
' Process.Start: one takes the link's URI, the other takes the presenter's server registration
' path.
Imports System.Diagnostics
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

<Represents(GetType(LoggedInUserPresenter)), Theme("Light"), Theme("Dark")>
Public Class LoggedInUserView2
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' TryCast returns Nothing when the DataContext is unset or is not a presenter, rather
            ' than throwing.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
        Dim proc As New ProcessStartInfo(e.Uri.AbsoluteUri)
        Process.Start(proc)
        e.Handled = True
    End Sub

    Private Sub Hyperlink_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Process.Start(DirectCast(Presenter, LoggedInUserPresenter).WorkerApplication.ServerInfo.RegistrationPath)
        e.Handled = True
    End Sub

End Class
