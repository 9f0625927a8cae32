''' <summary>
''' Combo box entry for number sequence variables, shared as
''' VariableTypeComboBoxItem.NumberSequence. It creates a NumberSequenceVariableTypeEditorPresenter
''' that receives this item and the parent presenter.
''' </summary>
Public Class NumberSequenceVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.NumberSequenceVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New NumberSequenceVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.NumberSequence
        End Get
    End Property
End Class
