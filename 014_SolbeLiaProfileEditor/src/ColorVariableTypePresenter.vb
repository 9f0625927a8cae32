' Pairs a color variable type presenter with its editor presenter. The type presenter wraps a
' ColorVariableTypeSection and builds the editor on request under a VariableEditorPresenter
' parent.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class ColorVariableTypePresenter
    Inherits VariableTypePresenter(Of ColorVariableTypeSection)

    ''' <summary>
    ''' Starts from a newly constructed section and takes only the service container from the
    ''' section presenter.
    ''' </summary>
    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New ColorVariableTypeSection)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As ColorVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        ' The parent must be a VariableEditorPresenter; any other type makes DirectCast throw
        ' InvalidCastException.
        Return New ColorVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
Public Class ColorVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of ColorVariableTypeSection)

    Friend Sub New(variableType As ColorVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

    ''' <summary>
    ''' The editor keeps no color-specific working state, so commit and revert run only the base
    ''' class work.
    ''' </summary>
    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()

    End Sub
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()

    End Sub


End Class
