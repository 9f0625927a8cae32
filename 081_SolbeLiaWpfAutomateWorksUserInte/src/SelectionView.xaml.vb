' Code-behind that passes input on this control to its SelectionPresenter, which is held as the
' DataContext. Delete, Backspace and the clear menu item all remove the selection, and a
' left-button press turns the presenter's active state on or off. Each handler casts Presenter
' directly, so each one expects the DataContext to be a SelectionPresenter.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for SelectionView.xaml
''' </summary>
<Represents(GetType(SelectionPresenter))>
Public Class SelectionView
  Inherits UserControl
  Implements IView

  ''' <summary>
  ''' Returns the DataContext of the xaml view.
  ''' </summary>
  Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DirectCast(DataContext, IPresenter)
    End Get
    Set
      DataContext = Value
    End Set
  End Property

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

  End Sub

  Private Sub DimensionSelectorView_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown

    Select Case (e.Key)
      Case Key.Delete, Key.Back
        DirectCast(Presenter, SelectionPresenter).RemoveSelection()
        ' Handling the key in the preview phase keeps child controls from also acting on Delete or
        ' Backspace.
        e.Handled = True
      Case Else
      ' Do nothing.
    End Select
  End Sub

  Private Sub DimensionSelectorView_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
    If e.LeftButton = MouseButtonState.Pressed Then

      With DirectCast(Presenter, SelectionPresenter)
        ' Toggle it.
        .IsActive = Not .IsActive
        ' The selection is re-applied only when the press switches the presenter to active, not
        ' when it switches it off.
        If .IsActive Then
          .TryReApplySelection()
        End If
      End With
    End If
  End Sub

  Private Sub ClearMenuItem_Click(sender As Object, e As RoutedEventArgs)
    DirectCast(Presenter, SelectionPresenter).RemoveSelection()
  End Sub
End Class
