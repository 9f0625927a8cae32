' Presents a LegacyData variable target. It allows every variable target type except temporary
' variables, and creates a fresh LegacyData whenever the base class asks for a new target.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class LegacyDataPresenter
    Inherits VariableTargetPresenter(Of LegacyData)

    Private _deleteCommand As CommandPresenterBase

    Friend Sub New(parent As VariableEditorPresenter, target As LegacyData)
        MyBase.New(parent, target, VariableTargetTypePresenter.AllVariableTargetTypes.Except({VariableTargetTypePresenter.TemporaryVariable}))
        ' Built once here, so DeleteCommand always returns this same instance.
        _deleteCommand = New DeleteLegacyDataCommand(Me)
    End Sub

    Public Overrides ReadOnly Property DeleteCommand() As CommandPresenterBase
        Get
            Return _deleteCommand
        End Get
    End Property

    Protected Overrides Function CreateVariableTarget() As VariableTarget
        Return New LegacyData
    End Function

End Class
