' Toggles unchecked to indeterminate (if three-state), then checked, then back to unchecked.
Imports System.Windows.Controls

Public Class CustomThreeStateCheckBox2
    Inherits CheckBox

    Protected Overrides Sub OnToggle()
        If Not IsChecked Then
            IsChecked = IIf(IsThreeState, Nothing, True)
        Else
            IsChecked = Not IsChecked.HasValue
        End If
    End Sub
End Class
