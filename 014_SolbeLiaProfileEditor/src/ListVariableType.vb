''' <summary>
''' Combo box entry for list variables, shared as VariableTypeComboBoxItem.List. Choosing it builds
''' a ListVariableTypeEditorPresenter that receives this item and the parent presenter.
''' </summary>
Public Class ListVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.ListVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New ListVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.List
        End Get
    End Property
End Class
