''' <summary>
''' Implements ITask and ICommandExecutionService without keeping any state: the ID and Priority
''' getters return 0 and their setters discard the value, Run, Add and Remove do nothing, Commands
''' returns Nothing, and Complete is declared but not raised here.
''' </summary>
Public Class CommandExecutionService
    Implements ITask, ICommandExecutionService

#Region "Events"
    Public Event Complete As EventHandler Implements ITask.Complete
#End Region

#Region "Properties"
    Public Property ID As Integer Implements ITask.ID
        Get
        End Get
        Set(value As Integer)
        End Set
    End Property
    Public Sub Run() Implements ITask.Run
    End Sub
    Public Property Priority As Integer Implements ITask.Priority
        Get
        End Get
        Set(value As Integer)
        End Set
    End Property

#End Region

#Region "ICommandExecutionService Implementation"
    Public Sub Add(command As ICommand) Implements ICommandExecutionService.Add
    End Sub

    Public ReadOnly Property Commands As System.Collections.Generic.List(Of ICommand) Implements ICommandExecutionService.Commands
        Get
            Return Nothing
        End Get
    End Property

    Public Sub Remove(command As ICommand) Implements ICommandExecutionService.Remove
    End Sub

#End Region

End Class
