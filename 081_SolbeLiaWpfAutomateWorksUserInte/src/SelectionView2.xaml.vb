' Code-behind for a selection view driven by the SelectionPresenter in its DataContext, which
' turns keyboard and mouse input into presenter calls. Backspace, Delete and the Clear menu item
' remove the selection. A left press toggles the presenter's active state and, when it becomes
' active, reapplies the selection.
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application

<Represents(GetType(SelectionPresenter)), Theme("Light"), Theme("Dark")>
Partial Public Class SelectionView2
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub DimensionSelectorView_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        Select Case e.Key
            Case Key.Back, Key.Delete
                DirectCast(Presenter, SelectionPresenter).RemoveSelection()
                ' Marking the preview event handled keeps the key from reaching the child controls
                ' inside the view.
                e.Handled = True
        End Select
    End Sub

    Private Sub DimensionSelectorView_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseDown
        If e.LeftButton = MouseButtonState.Pressed Then
            Dim selectionPresenter = DirectCast(Presenter, SelectionPresenter)
            ' The mouse event is not marked handled, so after the toggle the press still reaches
            ' the child that was clicked.
            selectionPresenter.IsActive = Not selectionPresenter.IsActive
            If selectionPresenter.IsActive Then selectionPresenter.TryReApplySelection()
        End If
    End Sub

    Private Sub ClearMenuItem_Click(sender As Object, e As RoutedEventArgs)
        DirectCast(Presenter, SelectionPresenter).RemoveSelection()
    End Sub

End Class
