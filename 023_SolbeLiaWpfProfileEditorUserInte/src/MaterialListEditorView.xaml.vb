' Holds a MaterialListEditorPresenter as DataContext and forwards two UI events to it. A button
' click asks it to update databases. A committed data grid row edit reports that data changed.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(MaterialListEditorPresenter))>
Partial Public Class MaterialListEditorView


    Implements IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Converts Presenter to the concrete presenter type implicitly, so both handlers expect a
    ''' MaterialListEditorPresenter to have been assigned.
    ''' </summary>
    Private ReadOnly Property TypedPresenter As MaterialListEditorPresenter
        Get
            Return Presenter
        End Get
    End Property

    Private Sub Button_ReadDatabases_Click(sender As Object, e As Windows.RoutedEventArgs)
        TypedPresenter.UpdateDatabases()
    End Sub

    Private Sub DataGrid_RowEditEnding_1(sender As Object, e As DataGridRowEditEndingEventArgs)

        Dim EditedItem As Object = e.Row.Item
        ' Cancelled row edits are ignored. RowEditEnding fires before the row's values are
        ' committed to the item.
        If e.EditAction = DataGridEditAction.Commit Then
            TypedPresenter.DataEdited()

        End If
    End Sub

End Class
