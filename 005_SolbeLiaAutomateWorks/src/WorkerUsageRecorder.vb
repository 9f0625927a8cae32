' UsageRecorder that forwards every recording call to the UsageProxy.AutomateWorksWorker types,
' identifying each command only by its runtime type name. StartRecording and ExecutingCommand
' return new proxy objects as IDisposable scopes, while the other overrides call static proxy
' methods.
Imports SolbeLia.Interfaces.Cad

Public Class WorkerUsageRecorder
    Inherits UsageRecorder

    Public Overrides Function StartRecording() As IDisposable
        Return New UsageProxy.AutomateWorksWorker.RunningJob
    End Function

    Public Overrides Function ExecutingCommand(info As Command) As IDisposable
        ' Uses GetType.Name, so all commands of the same class are recorded under one name.
        Return New UsageProxy.AutomateWorksWorker.ExecutingCommand(info.GetType.Name)
    End Function

    Public Overrides Sub StartedExecutingCommand(commandInfo As Command)
        UsageProxy.AutomateWorksWorker.ExecutingCommand.StartedExecuting(commandInfo.GetType.Name)
    End Sub

    Public Overrides Sub CommandCreated(commandInfo As Command)
        UsageProxy.AutomateWorksWorker.ExecutingCommand.CommandCreated(commandInfo.GetType.Name)
    End Sub

    Public Overrides Sub CompletedExecutingCommand(commandInfo As Command)
        UsageProxy.AutomateWorksWorker.ExecutingCommand.CompletedExecuting(commandInfo.GetType.Name)
    End Sub

    Public Overrides Sub UnhandledException(exception As Exception)
        UsageProxy.AutomateWorksWorker.UsageRecorder.RecordException(exception)
    End Sub

End Class
