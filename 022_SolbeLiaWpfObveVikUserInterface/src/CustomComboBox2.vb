' A ComboBox subclass that looks up the editable text box part of its template once the template
' is applied.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class CustomComboBox2
	Inherits ComboBox
	Public Sub New()
	End Sub

	Private _caretPosition As Integer

	Public Overrides Sub OnApplyTemplate()
		MyBase.OnApplyTemplate()

		Dim textBox As UIElement = DirectCast(Template.FindName("PART_EditableTextBox", Me), UIElement)
		' FindName returns Nothing when the template has no part of that name, and DirectCast
		' passes Nothing through unchanged.
		If textBox IsNot Nothing Then
		End If
	End Sub

	Private Sub TextBox_PreviewTextInput(ByVal sender As Object, ByVal e As TextCompositionEventArgs)
	End Sub

	Private Sub TextBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
	End Sub
End Class
