' Code-behind for the dimension selector view, with the presenter held as its data context. Back,
' Delete and the Clear menu item all call RemoveSelection. A mouse press flips the presenter's
' IsActive and, when that turns it on, asks the presenter to reapply its selection.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(DimensionSelectorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionSelectorView2
    Implements IView

    Public Sub New()
        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub DimensionSelectorView_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles Me.PreviewKeyDown
        Select Case e.Key
            ' Caught in the preview stage, before child controls see the key; marking it handled
            ' stops further routing.
            Case Key.Back, Key.Delete
                CType(Presenter, DimensionSelectorPresenter).RemoveSelection()
                e.Handled = True
        End Select
    End Sub

    Private Sub DimensionSelectorView_PreviewMouseDown(ByVal sender As Object, ByVal e As Input.MouseButtonEventArgs) _
        Handles Me.PreviewMouseDown
        ' The cast fails unless the data context is a DimensionSelectorPresenter.
        Dim TempPresenter = CType(DataContext, DimensionSelectorPresenter)
        ' Runs on every press inside the view, so two presses restore the earlier state.
        TempPresenter.IsActive = Not TempPresenter.IsActive
        If TempPresenter.IsActive Then
            TempPresenter.TryReApplySelection()
        End If
    End Sub

    Private Sub ClearMenuItem_Click(sender As Object, e As RoutedEventArgs)
        CType(Presenter, DimensionSelectorPresenter).RemoveSelection()
    End Sub
End Class
