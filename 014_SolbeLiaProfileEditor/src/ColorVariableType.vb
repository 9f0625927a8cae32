''' <summary>
''' Combo box entry for the color variable type. It reports VariableType.Color, and choosing it
''' builds a ColorVariableTypeEditorPresenter that receives this item and the parent presenter.
''' </summary>
Public Class ColorVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.ColorVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New ColorVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.Color
        End Get
    End Property
End Class
