' Code-behind for the about dialog view. Presenter is stored as DataContext, so bindings in the
' markup resolve against the presenter, and the two hyperlink handlers hand addresses to the
' shell's default handler.
Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IAboutDialogPresenter))>
Partial Public Class AboutDialogView
    Inherits UserControl
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub Hyperlink_Click(sender As Object, e As RoutedEventArgs)
        ' Opens one fixed address whichever hyperlink raised the click; the RequestNavigate
        ' handler instead opens each link's own target URI.
        Process.Start("https://www.vendor-site.example")
    End Sub

    Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
        Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
    End Sub

End Class
