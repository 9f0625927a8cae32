' Presenter and collection types for secondary and legacy data variable targets, plus a command
' that deletes a legacy data row. Secondary targets offer every target type except the temporary
' variable. The collections are observable lists of target presenters, and their Targets property
' gathers the wrapped target objects. The delete command removes its row from the owning editor's
' LegacyDataPresenters and flags the editor as changed.
Imports System.Collections.ObjectModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' Represents a wrapper around a SecondaryTarget object.
''' </summary>
Public Class SecondaryTargetPresenter
    Inherits VariableTargetPresenter(Of SecondaryTarget)

    Private _deleteCommand As CommandPresenterBase

    Friend Sub New(ByVal parent As VariableEditorPresenter, ByVal target As SecondaryTarget)
        ' Except removes TemporaryVariable from the types offered to a secondary target.
        MyBase.New(parent, target, VariableTargetTypePresenter.AllVariableTargetTypes.Except(
                       New VariableTargetTypePresenter() {VariableTargetTypePresenter.TemporaryVariable}))

        ' One delete command is created per presenter and returned on every read of DeleteCommand.
        _deleteCommand = New DeleteSecondaryTargetCommand(Me)
    End Sub

    Public Overrides ReadOnly Property DeleteCommand As CommandPresenterBase
        Get
            Return _deleteCommand
        End Get
    End Property

    Protected Overrides Function CreateVariableTarget() As VariableTarget
        Return New SecondaryTarget
    End Function
End Class

Public Class VariableTargetPresenterCollection(Of T As VariableTarget)
    Inherits ObservableCollection(Of VariableTargetPresenter(Of T))

    Public ReadOnly Property Targets As IEnumerable(Of T)
        Get
            ' A new list is built on each read, in collection order, so callers get a snapshot
            ' that later edits to the collection do not change.
            Dim _targets As New List(Of T)

            For Each key As VariableTargetPresenter(Of T) In Me
                _targets.Add(key.VariableTarget)
            Next
            Return _targets
        End Get
    End Property
End Class

''' <summary>
''' Represents a collection of LegacyDataPresenter objects.
''' </summary>
Public Class LegacyDataPresenterCollection
    Inherits VariableTargetPresenterCollection(Of LegacyData)
End Class

''' <summary>
''' Represents a collection of SecondaryTargetPresenter objects.
''' </summary>
Public Class SecondaryTargetPresenterCollection
    Inherits VariableTargetPresenterCollection(Of SecondaryTarget)
End Class

''' <summary>
''' Allows the user to delete a LegacyData variable value.
''' </summary>
Public Class DeleteLegacyDataCommand
    Inherits CommandPresenterBase

    Private _target As VariableTargetPresenter

    Friend Sub New(ByVal target As VariableTargetPresenter)
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTargets.DeleteVariableTargetCommand")

        _target = target
        CanExecute = True
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' The stored target must be a LegacyDataPresenter or the cast throws.
        _target.Parent.LegacyDataPresenters.Remove(DirectCast(_target, LegacyDataPresenter))

        ' Inform the underlying document that the users made changes.
        _target.Parent.UserMadeChanges()
    End Sub
End Class
