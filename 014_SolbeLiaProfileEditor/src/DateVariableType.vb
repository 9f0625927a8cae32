''' <summary>
''' Combo box entry whose VariableType is DateTime. Choosing it builds a
''' DateSelectorVariableTypeEditorPresenter that receives this item and the parent presenter.
''' </summary>
Public Class DateVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.DateVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New DateSelectorVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.DateTime
        End Get
    End Property

End Class
