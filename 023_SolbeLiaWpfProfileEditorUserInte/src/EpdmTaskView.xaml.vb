' WPF code-behind for the view of EpdmTaskSectionEditorPresenter. The presenter is held in
' DataContext. When a data-grid row edit is committed, the view calls DataEdited on the presenter;
' a cancelled edit sends nothing.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(EpdmTaskSectionEditorPresenter))>
Partial Public Class EpdmTaskView
    Inherits UserControl
    Implements IView


#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region


#Region "Public Subroutines"

    Public Sub New()
        ' Представление инициализируется.
        InitializeComponent()
    End Sub
#End Region

#Region "Types"
    ''' <summary>
    ''' Narrows Presenter to the concrete presenter type. CType throws InvalidCastException if a
    ''' different presenter type was assigned, and yields Nothing when none was.
    ''' </summary>
    Private ReadOnly Property TypedPresenter As EpdmTaskSectionEditorPresenter
        Get
            Return CType(Me.Presenter, EpdmTaskSectionEditorPresenter)
        End Get
    End Property


#End Region

    Private Sub DataGrid_RowEditEnding_1(ByVal sender As System.Object, ByVal e As System.Windows.Controls.DataGridRowEditEndingEventArgs)
        Dim myTask = e.Row.Item
        ' Only the Commit action notifies the presenter, so edits rolled back with Cancel leave it
        ' untouched.
        If e.EditAction = DataGridEditAction.Commit Then
            Me.TypedPresenter.DataEdited()
        End If


    End Sub

End Class
