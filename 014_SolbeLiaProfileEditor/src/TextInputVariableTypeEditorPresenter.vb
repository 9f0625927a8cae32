Imports SolbeLia.ObveVik

''' <summary>
''' Editor of a text variable type.
''' </summary>
Public Class TextInputVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of TextVariableTypeSection)

    Friend Sub New(variableType As TextVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

End Class
