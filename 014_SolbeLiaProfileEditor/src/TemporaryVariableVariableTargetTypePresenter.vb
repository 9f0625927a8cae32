' Presents a temporary variable target section. It has no dedicated editor class: CreatePresenter
' returns the generic VariableTargetTypeEditorPresenter closed over
' TemporaryVariableTargetSection, and Clone copies the presenter with its section.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class TemporaryVariableVariableTargetTypePresenter
    Inherits VariableTargetTypePresenter(Of TemporaryVariableTargetSection)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As TemporaryVariableTargetSection)
        MyBase.New(serviceContainer, targetType)
    End Sub
    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New VariableTargetTypeEditorPresenter(Of TemporaryVariableTargetSection)(parent)
    End Function

    ''' <summary>
    ''' A Nothing target gives a copy without one; otherwise the section's own Clone supplies the
    ''' copy's target.
    ''' </summary>
    Friend Overrides Function Clone() As VariableTargetTypePresenter
        If TargetType Is Nothing Then
            Return New TemporaryVariableVariableTargetTypePresenter(ServiceContainer)
        End If
        Return New TemporaryVariableVariableTargetTypePresenter(ServiceContainer, TargetType.Clone)
    End Function
End Class
