' WPF view for MaterialListEditorPresenter in the Light and Dark themes that passes user actions
' to the presenter held in DataContext. A button click asks it to update databases, and committed
' grid row edits report that data changed.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor


<Represents(GetType(MaterialListEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class MaterialListEditorView2
Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Narrows the stored presenter to its concrete type. Any other presenter type in DataContext
    ''' throws InvalidCastException here.
    ''' </summary>
    Private ReadOnly Property TypedPresenter As MaterialListEditorPresenter
        Get
            Return Presenter
        End Get
    End Property

    Private Sub Button_ReadDatabases_Click(sender As Object, e As RoutedEventArgs)
        TypedPresenter.UpdateDatabases()
    End Sub

    Private Sub DataGrid_RowEditEnding_1(ByVal sender As Object, ByVal e As DataGridRowEditEndingEventArgs)
        Dim rowView = e.Row.Item

        ' Cancelled row edits are ignored, so the presenter hears only about committed changes.
        If e.EditAction = DataGridEditAction.Commit Then
            TypedPresenter.DataEdited()
        End If
    End Sub
End Class
