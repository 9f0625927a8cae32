' Holds a header, a help command and an ordered collection of property editors. It disposes the
' editors together with the group.
Imports System.Collections.ObjectModel

Imports SolbeLia.Library
Imports SolbeLia.ObveVik

Public Class PropertyValueEditorGroupPresenter
	Inherits PresenterBase

	Private _showHelpCommand As ShowHelpTopicCommand
	Private _editor As EditorPresenter
	Private _header As String
	Private _editors As ObservableCollection(Of ProfileSectionPropertyEditorPresenter)

	'''<summary> Sorts the ValueEditors
	''' </summary>
	Friend Sub SortEditors()
		' Order By is a stable ascending sort: weights 2, 1, 1 become the two weight-1 editors in
		' their earlier order, then the weight-2 one.
		Dim orderedEditors = From editor In _editors
										 Order By editor.Weight
		' A new collection replaces the old one, so a reference taken earlier from ValueEditors
		' keeps the previous order.
		_editors = New ObservableCollection(Of ProfileSectionPropertyEditorPresenter)(orderedEditors)
	End Sub

	Public ReadOnly Property ShowHelpCommand As ShowHelpTopicCommand
		Get
			Return _showHelpCommand
		End Get
	End Property

	Public ReadOnly Property Header As String
		Get
			Return _header
		End Get
	End Property

	Public ReadOnly Property ValueEditors As ObservableCollection(Of ProfileSectionPropertyEditorPresenter)
		Get
			Return _editors
		End Get
	End Property


	Protected Overrides Sub Dispose(disposing As Boolean)
		' Iterates a copy so that changes to _editors during disposal cannot disturb the loop.
		Dim editors As ProfileSectionPropertyEditorPresenter() = _editors.ToArray()
		For Each editor As ProfileSectionPropertyEditorPresenter In editors
			editor.Dispose()
		Next
		_editors.Clear()
		MyBase.Dispose(disposing)
	End Sub

End Class
