#Region " Imports "

Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

#End Region 'Imports

<Interfaces.Application.Represents(GetType(EditConfiguratorModePresenter), "WorkerApplication")>
<Theme("Light")>
<Theme("Dark")>
Public Partial Class EditConfiguratorModeView2
    Implements Interfaces.Application.IView

#Region " Constructor "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region " Presenter "

    Public Property Presenter() As IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Presenter


#Region " Select All Deselect All "

    ''' <summary>
    ''' Acts on the selected rows only, not on every row. Each selected item must be an
    ''' InputFieldPresenter, or the loop throws InvalidCastException.
    ''' </summary>
    Private Sub SelectAllMenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Here is a context menu handler.
        ' We can access the target under the mouse by accessing the current selection.
        For Each fieldPresenter As InputFieldPresenter In DataGrid.SelectedItems
            fieldPresenter.Include = True
        Next
    End Sub

    Private Sub DeselectAllMenuItem_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        For Each fieldPresenter As InputFieldPresenter In DataGrid.SelectedItems
            fieldPresenter.Include = False
        Next
    End Sub

    ''' <summary>
    ''' Copies the clicked box's new state to every selected row. A null IsChecked leaves them
    ''' unchanged, and Handled stops the click from bubbling further.
    ''' </summary>
    Private Sub CheckBox_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim checkBox = DirectCast(sender, System.Windows.Controls.CheckBox)

        If checkBox.IsChecked.HasValue Then
            ' Handle de/selected items via Datagrid rather than Listbox
            For Each fieldPresenter As InputFieldPresenter In DataGrid.SelectedItems
                fieldPresenter.Include = checkBox.IsChecked.Value
            Next
        End If

        e.Handled = True
    End Sub

#End Region 'Select All Deselect All

End Class
