' Code-behind for a WPF view bound to a BomGridPresenter that handles row clicks in its DataGrids
' itself, mirroring each selection change onto both the TableViewItemPresenter items and their
' DataGridRow containers. The view's DataContext is the presenter. While the view is visible it
' holds a UsageProxy.ObveVik6.ConfigurationGroup, which it creates on show and disposes on hide.
' Both row handlers find their grid by walking up the visual tree, apply Ctrl-toggle, Shift-range
' or plain single selection, then mark the event handled.
Imports System.ComponentModel
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls

<Representsattribute(GetType(BomGridPresenter))> _
Partial Public Class BomGridView
    Implements IView

    Private _state As IDisposable

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Stored in DataContext so XAML bindings resolve against the presenter; the getter casts
    ''' DataContext back, so a DataContext that is not an IPresenter throws InvalidCastException.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub Administration_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Skipped in the designer so no ConfigurationGroup is created at design time.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return

        If IsVisible Then
            ' Becoming visible creates a new group; becoming hidden disposes the current one and
            ' clears the field so it is not disposed twice.
            _state = New UsageProxy.ObveVik6.ConfigurationGroup()
        ElseIf _state IsNot Nothing Then
            _state.Dispose()
            _state = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Ctrl toggles the clicked item, Shift selects from the grid's SelectedItem to the clicked
    ''' item, and a plain click selects only the clicked item and deselects every other item in the
    ''' presenter's Items.
    ''' </summary>
    Public Sub BomGridRow_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        Dim bomRow As DataGridRow = sender
        Dim bomDataContext As TableViewItemPresenter = bomRow.DataContext
        Dim viewModel As BomGridPresenter = DataContext
        Dim count As Integer
        ' Climbs from the row to the nearest DataGrid ancestor, which supplies Items, SelectedItem
        ' and the row containers.
        Dim dataGridGridViewValue As DependencyObject = VisualTreeHelper.GetParent(bomRow)

        Do While (Not (TypeOf dataGridGridViewValue Is DataGrid))
            dataGridGridViewValue = VisualTreeHelper.GetParent(dataGridGridViewValue)
        Loop
        Dim dataGridGridView As DataGrid = dataGridGridViewValue


        ' The presenter's IsSelected drives the toggle, and the row's IsSelected is set to match.
        If System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftCtrl) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightCtrl) Then
            If bomDataContext.IsSelected Then
                bomDataContext.Deselect()
                bomRow.IsSelected = False
            Else
                bomDataContext.Select()
                bomRow.IsSelected = True
            End If
        ElseIf System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftShift) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightShift) Then
            ' With no SelectedItem there is no anchor, so Shift-click selects only the clicked
            ' item and leaves the others as they are.
            If dataGridGridView.SelectedItem Is Nothing Then
                bomDataContext.Select()
                bomRow.IsSelected = True
            Else
                ' The range runs inclusively between the anchor and clicked indexes in either
                ' order: anchor 2 and click 5 selects items 2 to 5, click 1 selects 1 to 2. Items
                ' outside the range keep their selection.
                Dim FromIndex As Integer = dataGridGridView.Items.IndexOf(dataGridGridView.SelectedItem)
                Dim ToIndex As Integer = dataGridGridView.Items.IndexOf(bomDataContext)
                If ToIndex > FromIndex Then
                    For count = FromIndex To ToIndex
                        Dim otherBomDatacontext As TableViewItemPresenter = dataGridGridView.Items.Item(count)
                        otherBomDatacontext.Select()
                        ' ContainerFromItem gives Nothing for rows without a generated container,
                        ' such as virtualized rows off screen, so only their presenter is updated.
                        Dim otherBomRow As DataGridRow = dataGridGridView.ItemContainerGenerator.ContainerFromItem(otherBomDatacontext)
                        If otherBomRow IsNot Nothing Then otherBomRow.IsSelected = True
                    Next
                Else
                    For count = ToIndex To FromIndex
                        Dim otherBomDatacontext As TableViewItemPresenter = dataGridGridView.Items.Item(count)
                        otherBomDatacontext.Select()
                        Dim otherBomRow As DataGridRow = dataGridGridView.ItemContainerGenerator.ContainerFromItem(otherBomDatacontext)
                        If otherBomRow IsNot Nothing Then otherBomRow.IsSelected = True
                    Next

                End If
            End If
        Else
            bomDataContext.Select()
            bomRow.IsSelected = True
            ' Except drops the clicked item from the presenter's Items, so each other item is
            ' deselected in its presenter and, where its row exists, in the grid.
            For Each bomDataContext In DirectCast(viewModel, TableViewGridPresenter).Items.Except(New TableViewItemPresenter() {bomDataContext})
                bomDataContext.Deselect()
                Dim otherBomRow As DataGridRow = dataGridGridView.ItemContainerGenerator.ContainerFromItem(bomDataContext)
                If otherBomRow IsNot Nothing Then otherBomRow.IsSelected = False
            Next
        End If

        ' Marking the event handled keeps the DataGrid's own click selection from overriding the
        ' selection set here.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Same rules as BomGridRow_MouseLeftButtonDown, but for a details grid: the nearest DataGrid
    ''' ancestor is that grid, and plain-click deselection uses its DataContext, a BomItemPresenter,
    ''' rather than this view's presenter.
    ''' </summary>
    Public Sub BomDetailsRow_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        Dim bomDetailsRow As DataGridRow = sender
        Dim bomDetailsDataContext As TableViewItemPresenter = bomDetailsRow.DataContext
        Dim count As Integer
        Dim dataGridDetailsViewValue As DependencyObject = VisualTreeHelper.GetParent(bomDetailsRow)

        Do While (Not (TypeOf dataGridDetailsViewValue Is DataGrid))
            dataGridDetailsViewValue = VisualTreeHelper.GetParent(dataGridDetailsViewValue)
        Loop
        Dim dataGridDetailsView As DataGrid = dataGridDetailsViewValue

        Dim viewModel As BomItemPresenter = dataGridDetailsView.DataContext

        If System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftCtrl) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightCtrl) Then
            If bomDetailsDataContext.IsSelected Then
                bomDetailsDataContext.Deselect()
                bomDetailsRow.IsSelected = False
            Else
                bomDetailsDataContext.Select()
                bomDetailsRow.IsSelected = True
            End If
        ElseIf System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.LeftShift) Or System.Windows.Input.Keyboard.IsKeyDown(Windows.Input.Key.RightShift) Then
            If dataGridDetailsView.SelectedItem Is Nothing Then
                bomDetailsDataContext.Select()
                bomDetailsRow.IsSelected = True
            Else
                Dim FromIndex As Integer = dataGridDetailsView.Items.IndexOf(dataGridDetailsView.SelectedItem)
                Dim ToIndex As Integer = dataGridDetailsView.Items.IndexOf(bomDetailsDataContext)
                If ToIndex > FromIndex Then
                    For count = FromIndex To ToIndex
                        Dim otherBomDetailsDatacontext As TableViewItemPresenter = dataGridDetailsView.Items.Item(count)
                        otherBomDetailsDatacontext.Select()
                        Dim otherBomDetailsRow As DataGridRow = dataGridDetailsView.ItemContainerGenerator.ContainerFromItem(otherBomDetailsDatacontext)
                        If otherBomDetailsRow IsNot Nothing Then otherBomDetailsRow.IsSelected = True
                    Next
                Else
                    For count = ToIndex To FromIndex
                        Dim otherBomDetailsDatacontext As TableViewItemPresenter = dataGridDetailsView.Items.Item(count)
                        otherBomDetailsDatacontext.Select()
                        Dim otherBomDetailsRow As DataGridRow = dataGridDetailsView.ItemContainerGenerator.ContainerFromItem(otherBomDetailsDatacontext)
                        If otherBomDetailsRow IsNot Nothing Then otherBomDetailsRow.IsSelected = True
                    Next

                End If
            End If
        Else
            bomDetailsDataContext.Select()
            bomDetailsRow.IsSelected = True
            For Each bomDetailsDataContext In viewModel.Items.Except(New TableViewItemPresenter() {bomDetailsDataContext})
                bomDetailsDataContext.Deselect()
                Dim otherBomDetailsRow As DataGridRow = dataGridDetailsView.ItemContainerGenerator.ContainerFromItem(bomDetailsDataContext)
                If otherBomDetailsRow IsNot Nothing Then otherBomDetailsRow.IsSelected = False
            Next
        End If

        e.Handled = True
    End Sub
    
End Class
