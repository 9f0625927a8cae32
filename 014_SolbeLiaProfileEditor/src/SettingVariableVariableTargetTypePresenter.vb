' Presents a setting variable target section. It supplies a SettingVariableTargetEditorPresenter
' as editor and the fixed feature name "Setting", and its Clone copies the target section when one
' is set.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class SettingVariableVariableTargetTypePresenter
    Inherits VariableTargetTypePresenter(Of SettingVariableTargetSection)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As SettingVariableTargetSection)
        MyBase.New(serviceContainer, targetType)
    End Sub
    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New SettingVariableTargetEditorPresenter(parent)
    End Function

    ''' <summary>
    ''' Returns the same constant on every read; no state is kept.
    ''' </summary>
    Friend Overrides ReadOnly Property FeatureName As String
        Get
            Return "Setting"
        End Get
    End Property

    ''' <summary>
    ''' Without a target, the copy uses the one-argument constructor, which avoids calling Clone on
    ''' Nothing.
    ''' </summary>
    Friend Overrides Function Clone() As VariableTargetTypePresenter
        If TargetType Is Nothing Then
            Return New SettingVariableVariableTargetTypePresenter(ServiceContainer)
        End If
        Return New SettingVariableVariableTargetTypePresenter(ServiceContainer, TargetType.Clone)
    End Function
End Class
