' Adapts a task for display. Its name is the task's own ToString text, and its ExecuteCommand runs
' the task directly. The command is created once in the constructor; executing it calls the base
' DoExecute and then the task's Execute on the calling thread.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Extensions
Imports System.ComponentModel

Public Class TaskPresenter
    Inherits PresenterBase
    Implements ITaskPresenter

#Region " Constructor "

    Friend Sub New(ByVal task As Interfaces.Application.ITask)
        _task = task

        _executeCommand = New ExecuteTaskCommand(task)
    End Sub

#End Region

#Region " Properties "

    Private _task As Interfaces.Application.ITask
    Private _executeCommand As ExecuteTaskCommand

    Public ReadOnly Property Name() As String Implements ITaskPresenter.Name
        Get
            ' For a CopyDocumentTask this gives text such as "Copy document a.ext to b.ext".
            Return _task.ToString
        End Get
    End Property

#Region " ExecuteCommand "

    Public ReadOnly Property ExecuteCommand() As ICommandPresenter Implements ITaskPresenter.ExecuteCommand
        Get
            Return _executeCommand
        End Get
    End Property

#End Region

#End Region

End Class

Public Class ExecuteTaskCommand
    Inherits CommandPresenterBase

#Region " Constructor "

    Friend Sub New(ByVal task As Interfaces.Application.ITask)
        _task = task
        ' CanExecute is set once here and nothing in this class clears it, so the task can be run
        ' again after it finishes.
        Me.CanExecute = True
    End Sub

#End Region

#Region " Properties "

    Private _task As Interfaces.Application.ITask

#End Region

#Region " Function - Execute "

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)

        _task.Execute()
    End Sub

#End Region

End Class
