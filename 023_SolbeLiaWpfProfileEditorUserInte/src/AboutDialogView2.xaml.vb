' Shows the about dialog as a WPF user control, using its DataContext as the presenter so that
' markup bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
<Represents(GetType(SolbeLia.Library.Application.AboutDialogPresenter))>
Public Partial Class AboutDialogView2
    Inherits UserControl
    Implements IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' Yields Nothing instead of throwing when the DataContext holds something other than
            ' an IPresenter.
            Return TryCast(Me.DataContext, IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()
    End Sub

    Private Sub Hyperlink_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Process.Start("http://www.vendor.example")
    End Sub

End Class
