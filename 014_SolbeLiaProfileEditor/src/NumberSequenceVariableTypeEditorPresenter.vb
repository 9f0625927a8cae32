Imports SolbeLia.ObveVik

''' <summary>
''' Editor of a number sequence variable type.
''' </summary>
Public Class NumberSequenceVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of NumberSequenceVariableTypeSection)

    Friend Sub New(variableType As NumberSequenceVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

End Class
