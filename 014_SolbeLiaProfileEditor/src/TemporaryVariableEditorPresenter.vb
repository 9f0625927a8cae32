' Edits a temporary-variable target by wrapping the target's value source in a source presenter,
' which reports edits through UserMadeChanges. CommitChanges writes that presenter's value back to
' the target before the base commit.
Imports SolbeLia.ObveVik

Public Class TemporaryVariableEditorPresenter
    Inherits VariableTargetTypeEditorPresenter(Of TemporaryVariableTargetSection)

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent)
        ValueSource = New TemporaryVariableSourcePresenter(ServiceContainer, AddressOf UserMadeChanges, DirectCast(Me.TargetType, VariableTargetSection).ValueSource)
    End Sub

    Friend Overrides Sub CommitChanges()
        ' The value source is written back only here, so edits made in the source presenter stay
        ' off the target until a commit.
        DirectCast(Me.TargetType, VariableTargetSection).ValueSource = ValueSource.Value
        MyBase.CommitChanges()
    End Sub
End Class
