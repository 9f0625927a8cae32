Imports SolbeLia.ObveVik
Imports SolbeLia.Library

''' <summary>
''' A target of a variable in the variable's editor: the target section, whose kind the
''' VariableTargetTypePresenter of the section names and whose settings its editor edits.
''' </summary>
Public Class VariableTargetPresenter
    Inherits PresenterBase

    Private ReadOnly _parent As VariableEditorPresenter
    Private ReadOnly _variableTarget As VariableTargetSection

    Friend Sub New(parent As VariableEditorPresenter, variableTarget As VariableTargetSection)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _variableTarget = variableTarget
    End Sub

    Public ReadOnly Property Parent As VariableEditorPresenter
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property VariableTarget As VariableTargetSection
        Get
            Return _variableTarget
        End Get
    End Property

End Class

''' <summary>
''' The editor of the settings of one kind of variable target.
''' </summary>
Public Class VariableTargetTypeEditorPresenter(Of T As VariableTargetSection)
    Inherits PresenterBase

    Private ReadOnly _parent As VariableTargetPresenter

    Friend Sub New(parent As VariableTargetPresenter)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
    End Sub

    Public ReadOnly Property Parent As VariableTargetPresenter
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property TargetType As T
        Get
            Return CType(_parent.VariableTarget, T)
        End Get
    End Property

    Protected Sub UserMadeChanges()
        _parent.Parent.UserMadeChanges()
    End Sub

    Friend Overridable Sub CommitChanges()
    End Sub

End Class
