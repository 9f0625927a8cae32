' Code-behind for the WorkerStatusPresenter view, keeping the presenter in DataContext and opening
' hyperlinks through Process.Start.
Option Explicit On
Option Strict On


Imports System.Windows.Controls
Imports System.Windows.Navigation

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(WorkerStatusPresenter))>
Partial Public Class WorkerStatusView2
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      ' TryCast makes a DataContext that is not an IPresenter read as Nothing rather than throw.
      Return TryCast(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

  Private Sub Hyperlink_RequestNavigate(sender As Object, e As RequestNavigateEventArgs)
    Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))
    e.Handled = True
  End Sub


End Class
