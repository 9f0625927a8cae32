' View for DimensionSelectorPresenter that keeps the presenter in DataContext and turns input into
' presenter calls. Delete, Backspace and the Clear menu item each remove the current selection. A
' mouse press toggles the presenter's active state, and becoming active asks it to reapply its
' selection.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.ObveVik

''' <summary>
''' Interaction logic for DimensionSelectorView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(DimensionSelectorPresenter))>
Partial Public Class DimensionSelectorView
    Implements Interfaces.Application.IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return CType(Me.DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(ByVal value As Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private Sub DimensionSelectorView_PreviewKeyDown(sender As Object,
                                                     e As KeyEventArgs) _
        Handles Me.PreviewKeyDown

        Select Case e.Key
            Case Key.Delete, Key.Back
                CType(Me.Presenter, DimensionSelectorPresenter).RemoveSelection()

                ' Handling the tunnelling key event stops child controls and the bubbling KeyDown
                ' from also acting on Delete or Backspace.
                e.Handled = True

        End Select
    End Sub

    Private Sub DimensionSelectorView_PreviewMouseDown(sender As Object,
                                                       e As MouseButtonEventArgs) _
        Handles Me.PreviewMouseDown

        ' DataContext is the same object the Presenter property returns.
        With CType(Me.DataContext, DimensionSelectorPresenter)
            ' PreviewMouseDown tunnels from the view itself, so a press on any child control also
            ' toggles the state.
            .IsActive = Not .IsActive
            If .IsActive Then
                .TryReApplySelection()
            End If
        End With
    End Sub

    Private Sub ClearMenuItem_Click(sender As Object, e As Windows.RoutedEventArgs) Handles ClearMenuItem.Click
        CType(Me.Presenter, DimensionSelectorPresenter).RemoveSelection()
    End Sub
End Class
