Imports SolbeLia.ObveVik

''' <summary>
''' Editor of a dimension link variable type.
''' </summary>
Public Class DimensionLinkVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of DimensionLinkVariableTypeSection)

    Friend Sub New(variableType As DimensionLinkVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

End Class
