' Dialog that hands back a ParameterRuleInfo through Result: OK builds a new rule from the
' controls and closes with DialogResult True, while Cancel clears Result and closes with False, so
' Result is Nothing after a cancel.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik.Profile
Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor
Imports QuaneniaSoftware.Windows.Controls.SyntaxEditor.Highlighting

Partial Public Class ParameterRuleDialog


    Private _rule As ParameterRuleInfo

    Public ReadOnly Property Result As ParameterRuleInfo
        Get
            Return _rule
        End Get
    End Property


    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs) Handles CancelButton.Click
        _rule = Nothing
        DialogResult = False
    End Sub

    ''' <summary>
    ''' Builds the rule from the chosen parameter, the value text and the case option.
    ''' </summary>
    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
        _rule = New ParameterRuleInfo
        ' The parameter comes from the combo box's SelectedValue, not its displayed text.
        _rule.ParameterPath = CStr(ControlDataTargetProperties1.ItemComboBox.SelectedValue)
        _rule.ParameterValue = ParameterValueTextBox.Text
        ' IsChecked is nullable, so an indeterminate check box counts as case sensitive.
        _rule.IsCaseInsentive = CaseInsensitiveCheckBox.IsChecked.GetValueOrDefault()
        DialogResult = True
    End Sub

    Private Sub ParameterRuleWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

End Class
