Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls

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

  ''' <summary>
  ''' Navigates each time the DataContext becomes a presenter. That presenter must be a
  ''' FeedbackModePresenter, or the cast throws. Clearing the DataContext leaves the current page
  ''' loaded.
  ''' </summary>
  Private Sub FeedbackModeView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
    If Me.Presenter IsNot Nothing = True Then
      Dim oPresenter = CType(Me.Presenter, FeedbackModePresenter)
      Me.WebBrowser.Navigate(oPresenter.Source)

      AddHandler Me.WebBrowser.Navigated, Sub(s, e2)
                                            System.Diagnostics.Trace.WriteLine("höö")
                                          End Sub
    End If
  End Sub

End Class
