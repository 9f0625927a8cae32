''' <summary>
''' Combo box entry for toggle variables, shared as VariableTypeComboBoxItem.Toggle. Choosing it
''' builds a ToggleVariableTypeEditorPresenter that receives this item and the parent presenter.
''' </summary>
Public Class ToggleVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.ToggleVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New ToggleVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.Toggle
        End Get
    End Property
End Class
