''' <summary>
''' Cycles the check box from unchecked to indeterminate to checked and back, skipping indeterminate
''' unless IsThreeState is set.
''' </summary>
Public Class CustomThreeStateCheckBox
    Inherits CheckBox

    Protected Overrides Sub OnToggle()
        If IsChecked = False Then
            IsChecked = IIf(IsThreeState, Nothing, True)
        Else
            IsChecked = IsChecked Is Nothing
        End If
    End Sub
End Class
