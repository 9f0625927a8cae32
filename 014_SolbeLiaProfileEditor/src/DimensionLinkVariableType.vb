''' <summary>
''' Combo box entry for dimension link variables, shared as VariableTypeComboBoxItem.DimensionLink.
''' It creates a DimensionLinkVariableTypeEditorPresenter that receives this item and the parent
''' presenter.
''' </summary>
Public Class DimensionLinkVariableType
    Inherits VariableTypeComboBoxItem

    Friend Sub New()
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTypes.DimensionLinkVariableType")
    End Sub

    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As Interfaces.Application.IPresenter
        Return New DimensionLinkVariableTypeEditorPresenter(Me, parent)
    End Function

    Friend Overrides ReadOnly Property VariableType As VariableType
        Get
            Return VariableType.DimensionLink
        End Get
    End Property
End Class
