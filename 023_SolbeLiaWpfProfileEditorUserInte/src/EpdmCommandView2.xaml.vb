' Code-behind for the EpdmCommandSectionEditorPresenter view: the presenter sits in DataContext
' for bindings, and the presenter is told each time the user commits an edited data grid row.
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmCommandSectionEditorPresenter))>
Partial Public Class EpdmCommandView2
    Implements Interfaces.Application.IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region "Presenter property"

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set
            Me.DataContext = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Implicit narrowing from Presenter; the DataContext must be an
    ''' EpdmCommandSectionEditorPresenter or reading this throws InvalidCastException.
    ''' </summary>
    Private ReadOnly Property TypedPresenter As SolbeLia.ProfileEditor.EpdmCommandSectionEditorPresenter
        Get
            Return Me.Presenter
        End Get
    End Property

    Private Sub DataGrid_RowEditEnding_1(sender As Object, e As DataGridRowEditEndingEventArgs)
        Dim item = e.Row.Item

        ' Only committed row edits reach the presenter; a cancelled edit, such as one abandoned
        ' with Escape, is ignored.
        If e.EditAction = DataGridEditAction.Commit Then
            TypedPresenter.DataEdited()
        End If
    End Sub

End Class
