' Code-behind for the EpdmTaskSectionEditorPresenter view: DataContext carries the presenter for
' bindings, and a committed data grid row edit calls its DataEdited.
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls
Imports System.Windows

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmTaskSectionEditorPresenter))>
Partial Public Class EpdmTaskView2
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
	''' A presenter of another type in DataContext makes this conversion throw InvalidCastException.
	''' </summary>
	Private ReadOnly Property TypedPresenter As SolbeLia.ProfileEditor.EpdmTaskSectionEditorPresenter
		Get
			Return Me.Presenter
		End Get
	End Property

	Private Sub DataGrid_RowEditEnding_1(sender As Object, e As DataGridRowEditEndingEventArgs)
		Dim item = e.Row.Item

		' Only the Commit action notifies the presenter; cancelling an edit leaves the presenter
		' untouched.
		If e.EditAction = DataGridEditAction.Commit Then
			TypedPresenter.DataEdited()
		End If
	End Sub

End Class
