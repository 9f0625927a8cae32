''' <summary>
''' Combo box entry for material variables, shared as VariableTypeComboBoxItem.Material. Choosing it
''' builds a MaterialSelectorVariableTypeEditorPresenter that receives this item and the parent
''' presenter.
''' </summary>
Public Class MaterialVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.MaterialVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New MaterialSelectorVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.Material
        End Get
    End Property

End Class
