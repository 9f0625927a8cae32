''' <summary>
''' Combo box entry for user variables, shared as VariableTypeComboBoxItem.User. Choosing it builds
''' a UserSelectorVariableTypeEditorPresenter that receives this item and the parent presenter.
''' </summary>
Public Class UserVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.UserVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New UserSelectorVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.User
        End Get
    End Property
End Class
