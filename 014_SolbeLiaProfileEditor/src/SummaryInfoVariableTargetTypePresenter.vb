' Presents a summary info variable target section. It supplies a SummaryInfoEditorPresenter as
' editor and the fixed feature name "SummaryInfo", and its Clone copies the target section when
' one is set.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class SummaryInfoVariableTargetTypePresenter
    Inherits VariableTargetTypePresenter(Of SummaryInfoVariableTargetSection)

    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, targetType As SummaryInfoVariableTargetSection)
        MyBase.New(serviceContainer, targetType)
    End Sub
    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New SummaryInfoEditorPresenter(parent)
    End Function

    ''' <summary>
    ''' Returns a constant on every read, overriding the base class value.
    ''' </summary>
    Friend Overrides ReadOnly Property FeatureName As String
        Get
            Return "SummaryInfo"
        End Get
    End Property

    ''' <summary>
    ''' Without a target, the copy uses the one-argument constructor, which avoids calling Clone on
    ''' Nothing. Otherwise the section's own Clone supplies the copy's target.
    ''' </summary>
    Friend Overrides Function Clone() As VariableTargetTypePresenter
        If TargetType Is Nothing Then
            Return New SummaryInfoVariableTargetTypePresenter(ServiceContainer)
        End If
        Return New SummaryInfoVariableTargetTypePresenter(ServiceContainer, TargetType.Clone)
    End Function
End Class
