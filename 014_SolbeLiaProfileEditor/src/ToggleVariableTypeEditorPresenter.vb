Imports SolbeLia.ObveVik

''' <summary>
''' Editor of a toggle variable type.
''' </summary>
Public Class ToggleVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of ToggleVariableTypeSection)

    Friend Sub New(variableType As ToggleVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

End Class
