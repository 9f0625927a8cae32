' Code-behind for a WPF view bound to a ConfigurationGridPresenter that handles row clicks in its
' grid itself, mirroring each selection change onto both the TableViewItemPresenter items and
' their DataGridRow containers. It holds a UsageProxy.ObveVik6.ConfigurationGroup only while
' visible and disposes it when hidden.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports System.Windows.Controls

<Representsattribute(GetType(ConfigurationGridPresenter))> _
Partial Public Class ConfigurationGridView
    Implements IView

    Private _state As IDisposable
    
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing in the designer; becoming visible creates the group, and becoming hidden
    ''' disposes it and clears the field so a later hide does not dispose it again.
    ''' </summary>
    Private Sub Administration_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If DesignerProperties.GetIsInDesignMode(Me) Then Return

        If IsVisible Then
            _state = New UsageProxy.ObveVik6.ConfigurationGroup()
        ElseIf _state IsNot Nothing Then
            _state.Dispose()
            _state = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ctrl toggles the clicked item, Shift selects the inclusive index range between the grid's
    ''' SelectedItem and the clicked item, and a plain click selects only the clicked item and
    ''' deselects every other item in the presenter's Items.
    ''' </summary>
    Public Sub ConfigurationRow_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        Dim configurationRow As DataGridRow = sender
        Dim configurationDataContext As TableViewItemPresenter = configurationRow.DataContext
        Dim viewModel As ConfigurationGridPresenter = DataContext
        Dim count As Integer

        ' The grid is taken from TableViewGridView.TableViewDataGrid rather than found by walking
        ' up the visual tree from the row.
        Dim dataGridView As DataGrid = TableViewGridView.TableViewDataGrid

        If System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftCtrl) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightCtrl) Then
            If configurationDataContext.IsSelected Then
                configurationDataContext.Deselect()
                configurationRow.IsSelected = False
            Else
                configurationDataContext.Select()
                configurationRow.IsSelected = True
            End If
        ElseIf System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftShift) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightShift) Then
            If dataGridView.SelectedItem Is Nothing Then
                configurationDataContext.Select()
                configurationRow.IsSelected = True
            Else
                ' For example, an anchor at index 4 and a click at index 1 runs the second loop
                ' over 1 to 4; equal indexes also take that branch and select just the one item.
                Dim FromIndex As Integer = dataGridView.Items.IndexOf(dataGridView.SelectedItem)
                Dim ToIndex As Integer = dataGridView.Items.IndexOf(configurationDataContext)
                If ToIndex > FromIndex Then
                    For count = FromIndex To ToIndex
                        Dim otherConfigurationDatacontext As TableViewItemPresenter = dataGridView.Items.Item(count)
                        otherConfigurationDatacontext.Select()
                        ' Rows with no generated container, such as virtualized ones, give Nothing
                        ' here, so only their presenter is selected.
                        Dim otherConfigurationRow As DataGridRow = dataGridView.ItemContainerGenerator.ContainerFromItem(otherConfigurationDatacontext)
                        If otherConfigurationRow IsNot Nothing Then otherConfigurationRow.IsSelected = True
                    Next
                Else
                    For count = ToIndex To FromIndex
                        Dim otherConfigurationDatacontext As TableViewItemPresenter = dataGridView.Items.Item(count)
                        otherConfigurationDatacontext.Select()
                        Dim otherConfigurationRow As DataGridRow = dataGridView.ItemContainerGenerator.ContainerFromItem(otherConfigurationDatacontext)
                        If otherConfigurationRow IsNot Nothing Then otherConfigurationRow.IsSelected = True
                    Next

                End If
            End If
        Else
            configurationDataContext.Select()
            configurationRow.IsSelected = True
            For Each configurationDataContext In DirectCast(viewModel, TableViewGridPresenter).Items.Except(New TableViewItemPresenter() {configurationDataContext})
                configurationDataContext.Deselect()
                Dim otherConfigurationRow As DataGridRow = dataGridView.ItemContainerGenerator.ContainerFromItem(configurationDataContext)
                If otherConfigurationRow IsNot Nothing Then otherConfigurationRow.IsSelected = False
            Next
        End If
        ' Marking the event handled stops the DataGrid's own click handling from replacing this
        ' selection.
        e.Handled = True
    End Sub

End Class
