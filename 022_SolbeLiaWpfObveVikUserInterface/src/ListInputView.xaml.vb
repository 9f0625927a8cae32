' Forwards typing, selection, drop-down and key events from a search text box and an item combo
' box to the ListPresenter2 held as DataContext. Assigning Presenter hands that presenter a
' callback that moves focus to the combo box. Handlers act only once the control is loaded, and
' most act only when the DataContext is a ListPresenter2.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.Helpers
<RepresentsAttribute(GetType(ListPresenter2))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class ListInputView3
	Inherits UserControl
	Implements IView

	Public Property Presenter As IPresenter Implements IView.Presenter

		Get
			Return DataContext
		End Get
		Set(value As IPresenter)
			DataContext = value
			' This runs after DataContext is set because ListPresenter reads the new DataContext;
			' the presenter can then call FocusList to put focus on ItemCombo.
			ListPresenter.FocusList = New Action(AddressOf MoveFocusToList)
		End Set
	End Property

	''' <summary>
	''' Returns Nothing when the DataContext is empty or holds another presenter type.
	''' </summary>
	Private ReadOnly Property ListPresenter() As SolbeLia.ObveVik.ListPresenter2
		Get
			Return TryCast(DataContext, SolbeLia.ObveVik.ListPresenter2)
		End Get
	End Property

	Public Sub MoveFocusToList()
		ItemCombo.Focus()
	End Sub

	''' <summary>
	''' Set while OnItemSelected runs, so selection changes raised during that call are not sent
	''' back to the presenter.
	''' </summary>
	Private _selectingItem As Boolean

	Private Sub TextBox1_TextChanged_1(sender As Object, e As TextChangedEventArgs)
		If IsLoaded Then
			If ListPresenter IsNot Nothing Then
				ListPresenter.OnSearchTextChanged(TextBox1.Text)
			End If
		End If
	End Sub

	Private Sub SearchList1_SelectionChanged_1(sender As Object, e As SelectionChangedEventArgs)
	End Sub

	Private Sub ItemCombo_SelectionChanged_1(sender As Object, e As SelectionChangedEventArgs)
		If _selectingItem = False Then
			If IsLoaded Then
				If ListPresenter IsNot Nothing Then
					_selectingItem = True
					ListPresenter.OnItemSelected(TryCast(ItemCombo.SelectedItem, DataRow))
					_selectingItem = False
				End If
			End If
		End If
	End Sub

	Private Sub ItemCombo_DropDownClosed_1(sender As Object, e As EventArgs)
		If IsLoaded Then
			If ListPresenter IsNot Nothing Then
				ListPresenter.OnDropDownClosed()
			End If
		End If
	End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        If IsLoaded Then
            If ListPresenter IsNot Nothing Then
                ListPresenter.OnRequestDropDown()
            End If
        End If
    End Sub

    Private Sub TextBox1_PreviewKeyDown_1(sender As Object, e As KeyEventArgs)

        If IsLoaded Then
            ' Down or Tab asks the presenter to focus a list item, while Enter asks it to select
            ' the best match.
            If e.Key = Key.Down Or e.Key = Key.Tab Then

                ListPresenter.OnRequestListItemFocus()
            ElseIf e.Key = Key.Enter Or e.Key = Key.Enter Then
                ' If user presses Enter (NumPadEnter not recognized here for some reason), 
                ' then try and select the best match
                ' We need to do this at this level due to scope of the if condition and datarow search
                If ListPresenter.TrySelectTheOne() Then
                    ' Only adjust the caret position after a successful selection of a list item,
                    ' otherwise when Enter is pressed dialog default response will be invoked
                    If String.IsNullOrEmpty(TextBox1.Text) = False Then
                        TextBox1.CaretIndex = TextBox1.Text.Length
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Leaves the wheel event unhandled so it keeps routing to other elements.
    ''' </summary>
    Private Sub TextBox1_PreviewMouseWheel_1(sender As Object, e As MouseWheelEventArgs)
		If IsLoaded Then
			If ListPresenter IsNot Nothing Then
				e.Handled = False
			End If
		End If
	End Sub

	Private Sub TextBox1_PreviewMouseLeftButtonDown_1(sender As Object, e As MouseButtonEventArgs)
		If IsLoaded Then
			If ListPresenter IsNot Nothing Then
				' A read-only text box cannot be typed in, so a click opens the drop-down instead
				' and is marked handled so the text box does not process it.
				If TextBox1.IsReadOnly Then
					ListPresenter.OnRequestDropDown()
					e.Handled = True
				End If
			End If
		End If
    End Sub

    Private Sub ItemCombo_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
        e.Handled = False
    End Sub
End Class
