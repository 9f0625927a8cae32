' Runs the chosen InputModeItem's Execute when the combo box selection changes. The _isUpdating
' flag makes the handler ignore selection changes raised while Execute is still running, so one
' user choice executes once.
Imports System.ComponentModel
Imports SolbeLia.ObveVik

Partial Public Class InputModeComboBox

    ''' <summary>
    ''' True only while an item's Execute call is in progress inside the selection handler.
    ''' </summary>
    Private _isUpdating As Boolean

    Private WithEvents _presenter As PropertiesModePresenter

    Private Sub ComboBox_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If _isUpdating = False Then
            ' Set before Execute, because Execute can change the selection and fire this handler
            ' again.
            _isUpdating = True
            ' A cleared selection gives Nothing here, and nothing is executed.
            Dim item As InputModeItem = CType(VariableSourceComboBox.SelectedItem, InputModeItem)
            If item IsNot Nothing Then
                item.Execute()
            End If
            _isUpdating = False
        End If

    End Sub

    Private Sub _presenter_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles _presenter.PropertyChanged
        Select Case e.PropertyName
            Case "VariableValueSource"
            Case "SelectionType"

        End Select

    End Sub
End Class
