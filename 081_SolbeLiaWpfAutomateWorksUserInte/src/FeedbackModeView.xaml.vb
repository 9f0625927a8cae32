' View for FeedbackModePresenter that hosts a WebBrowser. Each time the DataContext changes to a
' presenter, the browser navigates to that presenter's Source, and a tracing handler is attached
' to Navigated.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(FeedbackModePresenter))>
Partial Public Class FeedbackModeView
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return CType(DataContext, IPresenter)
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

  Private Sub FeedbackModeView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
    If Me.Presenter IsNot Nothing = True Then
      ' CType throws if the presenter is any type other than FeedbackModePresenter.
      Dim oPresenter = CType(Me.Presenter, FeedbackModePresenter)
      Me.WebBrowser.Navigate(oPresenter.Source)

      ' Removing the handler before adding it leaves exactly one handler, even after many
      ' DataContext changes.
      RemoveHandler Me.WebBrowser.Navigated, AddressOf WebBrowser_NavigatedTrace
      AddHandler Me.WebBrowser.Navigated, AddressOf WebBrowser_NavigatedTrace
    End If
  End Sub

  Private Sub WebBrowser_NavigatedTrace(s As Object, e2 As NavigationEventArgs)
    System.Diagnostics.Trace.WriteLine("höö")
  End Sub

End Class
