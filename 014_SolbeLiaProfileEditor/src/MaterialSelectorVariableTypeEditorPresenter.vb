Imports SolbeLia.ObveVik

''' <summary>
''' Editor of a material selector variable type.
''' </summary>
Public Class MaterialSelectorVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of MaterialVariableTypeSection)

    Friend Sub New(variableType As MaterialVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

End Class
