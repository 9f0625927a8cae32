Imports SolbeLia.ObveVik

''' <summary>
''' The editor of a custom-property target.
''' </summary>
Public Class CustomPropertyEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of CustomPropertyVariableTargetSection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
    End Sub
End Class

''' <summary>
''' The editor of a summary-information target.
''' </summary>
Public Class SummaryInfoEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of SummaryInfoVariableTargetSection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
    End Sub
End Class

''' <summary>
''' The editor of an attribute target.
''' </summary>
Public Class AttributeEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of AttributeVariableTargetSection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
    End Sub
End Class

''' <summary>
''' The editor of a target that is another variable.
''' </summary>
Public Class ReferencedVariableEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of ReferencedVariableTargetSection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
    End Sub
End Class

''' <summary>
''' The editor of a PDM variable target.
''' </summary>
Public Class EpdmVariableTypeEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of EpdmVariableTargetSection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
    End Sub
End Class
