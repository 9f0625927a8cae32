' A WPF user control whose DataContext serves as its presenter. While the control is visible it
' holds a new ObveVik6.ConfigurationGroup as disposable state, and it disposes that state when the
' control is hidden. A row mouse handler applies plain-click, Ctrl-click and Shift-click selection
' to the TableViewItemPresenter items and to their DataGrid rows, keeping the two in step.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.UsageProxy

<Interfaces.Application.RepresentsAttribute(GetType(TaskPaneConfigurationGridPresenter))> _
Partial Public Class TaskPaneConfigurationGridView
    Inherits UserControl
    Implements IView

#Region " Constructor "

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#End Region

#Region " Private Declarations "

    ''' <summary>
    ''' Set when the control becomes visible and reset to Nothing when it is hidden, so it is
    ''' Nothing before the first show.
    ''' </summary>
    Private _state As IDisposable

#End Region

#Region " IView Implementation "

    Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The presenter exists only as the DataContext, so bindings in the markup see the same
            ' object; the cast throws if DataContext holds anything that is not an IPresenter.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

#Region " Event Handlers "


    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged

        ' Skipped in the designer so that previewing the control creates no state.
        If DesignerProperties.GetIsInDesignMode(Me) Then Exit Sub

        If Me.IsVisible Then
            _state = New ObveVik6.ConfigurationGroup
        Else
            ' Covers a hide that arrives before any show.
            If _state Is Nothing Then Exit Sub
            _state.Dispose()
            ' Cleared so that a second hide does not dispose the same object again.
            _state = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Throws on the casts unless sender is a DataGridRow bound to a TableViewItemPresenter and the
    ''' control's DataContext is a TaskPaneConfigurationGridPresenter.
    ''' </summary>
    Public Sub ConfigurationRow_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)

        Dim row As DataGridRow = CType(sender, DataGridRow)
        Dim item As TableViewItemPresenter = CType(row.DataContext, TableViewItemPresenter)
        Dim group As TaskPaneConfigurationGridPresenter = CType(DataContext, TaskPaneConfigurationGridPresenter)
        Dim grid As DataGrid = TableViewGridView.TableViewDataGrid
        If Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl) Then
            ' Multiselect with CTRL
            If item.IsSelected Then
                item.Deselect()
                row.IsSelected = False
            Else
                item.Select()
                row.IsSelected = True
            End If
        ElseIf Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Then
            ' Multiselect with SHIFT
            If grid.SelectedItem Is Nothing Then
                item.Select()
                row.IsSelected = True
            Else
                ' The range is inclusive between the grid's SelectedItem and the clicked item. For
                ' example, with row 2 selected and row 5 Shift-clicked, rows 2 through 5 are
                ' selected and nothing outside the range is deselected.
                Dim endIndex As Integer = grid.Items.IndexOf(grid.SelectedItem)
                Dim startIndex As Integer = grid.Items.IndexOf(item)
                If startIndex > endIndex Then
                    Dim m As Integer = endIndex
                    For n As Integer = m To startIndex
                        Dim selectionItem As TableViewItemPresenter = CType(grid.Items(n), TableViewItemPresenter)
                        selectionItem.Select()
                        ' ContainerFromItem gives Nothing for rows with no generated container, so
                        ' only the presenter item is selected for them.
                        Dim selectionRow As DataGridRow = CType(grid.ItemContainerGenerator.ContainerFromItem(selectionItem), DataGridRow)
                        If selectionRow IsNot Nothing Then selectionRow.IsSelected = True
                    Next
                Else
                    Dim m As Integer = startIndex
                    For n As Integer = m To endIndex
                        Dim selectionItem As TableViewItemPresenter = CType(grid.Items(n), TableViewItemPresenter)
                        selectionItem.Select()
                        Dim selectionRow As DataGridRow = CType(grid.ItemContainerGenerator.ContainerFromItem(selectionItem), DataGridRow)
                        If selectionRow IsNot Nothing Then selectionRow.IsSelected = True
                    Next
                End If
            End If
        Else
            ' Select this item and deselect all other items in this group
            item.Select()
            row.IsSelected = True
            ' Except leaves out only the clicked item, so every other item in the group is
            ' deselected.
            For Each deselectItem As TableViewItemPresenter In CType(group, TableViewGridPresenter).Items.Except({item})
                deselectItem.Deselect()
                Dim deselectRow As DataGridRow = CType(grid.ItemContainerGenerator.ContainerFromItem(deselectItem), DataGridRow)
                If deselectRow IsNot Nothing Then deselectRow.IsSelected = False
            Next
        End If
        ' Marks the click as handled, so handlers later on the route that skip handled events do
        ' not act on it.
        e.Handled = True

    End Sub

    Private Sub TaskPaneConfigurationGridView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        System.Diagnostics.Trace.WriteLine("Loaded")

    End Sub

#End Region

End Class
