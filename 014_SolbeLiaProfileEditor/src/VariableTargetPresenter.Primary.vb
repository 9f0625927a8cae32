' Presenter for the primary variable target: it offers every variable target type and supplies a
' new PrimaryTarget through the CreateVariableTarget override.
Imports SolbeLia.ObveVik

''' <summary>
''' Represents a wrapper around a PrimaryTarget object.
''' </summary>
Public Class PrimaryTargetPresenter
    Inherits VariableTargetPresenter(Of PrimaryTarget)

    Friend Sub New(ByVal parent As VariableEditorPresenter, ByVal target As PrimaryTarget)
        MyBase.New(parent, target, VariableTargetTypePresenter.AllVariableTargetTypes)
    End Sub

    Protected Overrides Function CreateVariableTarget() As VariableTarget
        Return New PrimaryTarget
    End Function
End Class
