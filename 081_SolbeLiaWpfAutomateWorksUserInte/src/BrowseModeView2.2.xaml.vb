' Code-behind for a WorkerModePresenter view offered in Light and Dark themes. The presenter is
' kept in DataContext. Selecting grid rows fills the property grid, and hyperlinks are handed to
' Process.Start.
Option Explicit On
Option Strict On


Imports System.Windows.Controls
Imports System.Windows.Navigation

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(WorkerModePresenter)),
 Theme("Light"),
 Theme("Dark")>
Partial Public Class WorkerModeView2
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return CType(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

  Private Sub DataGrid_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
    ' Each selected row is cast to JobPresenter, and the property grid shows its Job rather than
    ' the presenter.
    PropertyGrid.DataObjects = Me.JobGrid.SelectedItems.Cast(Of Object).Select(Function(cp) CType(cp, JobPresenter).Job)
  End Sub

  Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
    Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
    ' Marking the event handled stops it from routing further once the URI is started.
    e.Handled = True
  End Sub

End Class
