' Code-behind for the EpdmHookSectionEditorPresenter view; bindings go through DataContext, and a
' committed data grid row edit triggers the presenter's DataEdited.
Imports SolbeLia.ProfileEditor
Imports System.Windows.Controls
Imports System.Windows

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmHookSectionEditorPresenter))>
Partial Public Class EpdmHookView2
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
	''' Converts the stored presenter to the concrete type, which the grid handler needs in order to
	''' reach DataEdited.
	''' </summary>
	Private ReadOnly Property TypedPresenter As SolbeLia.ProfileEditor.EpdmHookSectionEditorPresenter
		Get
			Return Me.Presenter
		End Get
	End Property

	Private Sub DataGrid_RowEditEnding_1(sender As Object, e As DataGridRowEditEndingEventArgs)
		Dim item = e.Row.Item

		' A cancelled row edit returns without notifying the presenter.
		If e.EditAction = DataGridEditAction.Commit Then
			TypedPresenter.DataEdited()
		End If
	End Sub

End Class
