''' <summary>
''' Combo box entry for text variables, and the fallback that FromVariableType returns. Choosing it
''' builds a TextInputVariableTypeEditorPresenter that receives this item and the parent presenter.
''' </summary>
Public Class TextVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.TextVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New TextInputVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.Text
        End Get
    End Property
End Class
