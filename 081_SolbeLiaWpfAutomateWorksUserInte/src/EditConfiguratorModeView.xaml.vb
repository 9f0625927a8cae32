' Code-behind for a WPF control whose grid rows are InputFieldPresenter items; every handler
' writes Include on all currently selected rows at once, and the presenter is kept in DataContext
' for binding.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(EditConfiguratorModePresenter), "WorkerApplication")>
Public Class EditConfiguratorModeView
   Inherits UserControl
   Implements IView

   Private Sub SelectAllMenuItem_Click(sender As Object, e As RoutedEventArgs)
      ' Each selected item must be an InputFieldPresenter, or the loop's cast throws.
      For Each InputFieldEntry As InputFieldPresenter In DataGrid.SelectedItems
         InputFieldEntry.Include = True
      Next
   End Sub

   Private Sub DeselectAllMenuItem_Click(sender As Object, e As RoutedEventArgs)
      For Each InputFieldEntry As InputFieldPresenter In DataGrid.SelectedItems
         InputFieldEntry.Include = False
      Next
   End Sub

   Private Sub CheckBox_Click(sender As Object, e As RoutedEventArgs)
      Dim clickedCheckBox As Controls.CheckBox = sender
      ' When IsChecked is Nothing (the indeterminate state), no row changes. Otherwise the clicked
      ' box's new state is copied to every selected row, so one click updates the whole selection.
      If clickedCheckBox.IsChecked.HasValue Then
         For Each InputFieldEntry As InputFieldPresenter In DataGrid.SelectedItems
            InputFieldEntry.Include = clickedCheckBox.IsChecked.Value
         Next
      End If
      ' Marks the routed Click as handled, so ancestor elements don't react to it as well.
      e.Handled = True
   End Sub

   Public Overloads Property Presenter As IPresenter Implements IView.Presenter
      Get
         Return DataContext
      End Get
      Set(value As IPresenter)
         DataContext = value
      End Set
   End Property
End Class
