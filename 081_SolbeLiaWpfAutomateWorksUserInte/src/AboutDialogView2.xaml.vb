' A themed WPF view that holds its presenter in DataContext, so XAML bindings resolve against it,
' and opens hyperlinks through the system's process launcher.
Imports System.Windows.Navigation
Imports System.Windows
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for AboutDialogView2.xaml
''' </summary>
<Represents(GetType(IAboutDialogPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class AboutDialogView2 : Inherits System.Windows.Controls.UserControl : Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "IView Interface"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' TryCast yields Nothing rather than throwing when DataContext holds no presenter.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

#Region "Event Handlers"

    Private Sub Hyperlink_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Process.Start("https://www.vendor.example")
    End Sub

    Private Sub Hyperlink_RequestNavigate(sender As System.Object, e As System.Windows.Navigation.RequestNavigateEventArgs)
        ' Opens the hyperlink's own target URI, unlike the click handler, which always opens one
        ' fixed address.
        Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
    End Sub

#End Region

End Class
