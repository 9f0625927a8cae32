' Commands that add a secondary target row or a legacy data row to a variable editor, and a
' generic base that ties a target presenter to one VariableTarget type. Each add command appends a
' new presenter, built with no target object, to the matching collection of its editor.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class AddSecondaryTargetCommand
    Inherits CommandPresenterBase

    Private _variableEditor As VariableEditorPresenter

    Friend Sub New(ByVal variableEditor As VariableEditorPresenter)
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTargets.AddSecondaryTargetCommand")

        _variableEditor = variableEditor
        CanExecute = True
    End Sub

    Public ReadOnly Property VariableEditor As VariableEditorPresenter
        Get
            Return _variableEditor
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        ' Nothing is passed as the target, so the new row does not start from an existing
        ' SecondaryTarget object.
        VariableEditor.SecondaryTargetPresenters.Add(New SecondaryTargetPresenter(VariableEditor, Nothing))
    End Sub
End Class

''' <summary>
''' Represents a request to add a new LegacyData value to the underlying
''' LegacyData targets collection.
''' </summary>
Public Class AddLegacyDataCommand
    Inherits CommandPresenterBase

    Private _variableEditor As VariableEditorPresenter

    Friend Sub New(ByVal variableEditor As VariableEditorPresenter)
        MyBase.New("Modes.ProfileEditorMode.ProfileSections.VariablesSection.VariableTargets.AddLegacyDataCommand")

        _variableEditor = variableEditor
        CanExecute = True
    End Sub

    Public ReadOnly Property VariableEditor As VariableEditorPresenter
        Get
            Return _variableEditor
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        VariableEditor.LegacyDataPresenters.Add(New LegacyDataPresenter(VariableEditor, Nothing))
    End Sub
End Class

''' <summary>
''' Represents a wrapper around a VariableTarget of a specific type.
''' </summary>
Public MustInherit Class VariableTargetPresenter(Of T As VariableTarget)
    Inherits VariableTargetPresenter

    ''' <summary>
    ''' Restricts the target passed to the base constructor to type T, together with the target
    ''' types the row may offer.
    ''' </summary>
    Protected Sub New(ByVal parent As VariableEditorPresenter, ByVal target As T, ByVal targetTypes As IEnumerable(Of VariableTargetTypePresenter))
        MyBase.New(parent, target, targetTypes)
    End Sub
End Class
