' Code-behind for a themed about dialog whose presenter lives in the DataContext, so XAML bindings
' reach it directly. The Loaded handler applies the theme once the visual tree exists, and the
' hyperlink handlers pass addresses to the operating system shell.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports System.Windows.Navigation

<Represents(GetType(AboutDialogPresenter))> _
<Theme("Light")> _
<Theme("Dark")> _
Partial Public Class AboutDialogView2
  Implements IView

#Region "Constructor"
  Public Sub New()
    InitializeComponent()
  End Sub
#End Region

#Region "Property"
  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      ' TryCast returns Nothing instead of throwing when the DataContext holds a non-presenter.
      Return TryCast(Me.DataContext, IPresenter)
    End Get
    Set(ByVal Value As IPresenter)
      Me.DataContext = Value
    End Set
  End Property
#End Region

#Region "Auxiliar method"
  Private Sub Hyperlink_Click(sender As Object, e As System.Windows.RoutedEventArgs)
    System.Diagnostics.Process.Start("http://www.vendor.example")
  End Sub

  Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
    System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri))
  End Sub

  Private Sub AboutDialogView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    ThemeHelper.ApplyThemeTo(Me)
  End Sub
#End Region

End Class
