' Subclasses ComboBox and, once its control template is applied, looks up the template part named
' PART_EditableTextBox; handlers for text input and selection changes are declared alongside.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class CustomComboBox
    Inherits ComboBox

    Private _caretPosition As Integer

    Public Overrides Sub OnApplyTemplate()
        ' The base call comes first so the template is in place before its parts are looked up.
        MyBase.OnApplyTemplate()

        ' Find the editable TextBox part in the ComboBox's ControlTemplate
        Dim _editTextBox = CType(Me.Template.FindName("PART_EditableTextBox", Me), UIElement)

        ' FindName returns Nothing when a replacement template has no part with that name.
        If _editTextBox IsNot Nothing Then
        End If
    End Sub

    Private Sub TextBox_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
    End Sub

    Private Sub TextBox_SelectionChanged(sender As Object, e As RoutedEventArgs)

    End Sub
End Class
