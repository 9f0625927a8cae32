' Presents the user variable type in the variable type choices. The short constructor creates a
' fresh UserVariableTypeSection for a new variable, while the other wraps an existing section.
' CreatePresenter builds the matching editor, whose commit and revert only run the base behaviour.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class UserVariableTypePresenter
    Inherits VariableTypePresenter(Of ObveVik.UserVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New ObveVik.UserVariableTypeSection)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As ObveVik.UserVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub
    ''' <summary>
    ''' The parent must be a VariableEditorPresenter, or DirectCast throws InvalidCastException.
    ''' </summary>
    Friend Overrides Function CreatePresenter(parent As Library.PresenterBase) As IPresenter
        Return New UserSelectorVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function
End Class
Public Class UserSelectorVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of ObveVik.UserVariableTypeSection)

    Friend Sub New(variableType As UserVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()

    End Sub

    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()

    End Sub
End Class
