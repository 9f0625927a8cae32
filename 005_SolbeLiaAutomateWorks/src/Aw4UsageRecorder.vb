''' <summary>
''' Forwards each usage event to the UsageProxy.AutomateWorks6 types. Starting a recording returns a
''' new RunningConfigurator, and a running command returns a new ExecutingCommand; disposing either
''' object ends that session. The command is identified by its type, with the full
''' namespace-qualified name for ExecutingCommand but the short name for the started, created and
''' completed notifications.
''' </summary>
Public Class Aw4UsageRecorder
    Inherits UsageRecorder

    Public Overrides Function StartRecording() As IDisposable
        Return New UsageProxy.AutomateWorks6.RunningConfigurator
    End Function

    Public Overrides Function ExecutingCommand(info As Interfaces.Cad.Command) As IDisposable
        Return New UsageProxy.AutomateWorks6.ExecutingCommand(info.GetType.ToString)
    End Function

    Public Overrides Sub StartedExecutingCommand(commandInfo As Interfaces.Cad.Command)
        UsageProxy.AutomateWorks6.ExecutingCommand.StartedExecuting(commandInfo.GetType.Name)
    End Sub

    Public Overrides Sub CommandCreated(commandInfo As Interfaces.Cad.Command)
        UsageProxy.AutomateWorks6.ExecutingCommand.CommandCreated(commandInfo.GetType.Name)
    End Sub

    Public Overrides Sub CompletedExecutingCommand(commandInfo As Interfaces.Cad.Command)
        UsageProxy.AutomateWorks6.ExecutingCommand.CompletedExecuting(commandInfo.GetType.Name)
    End Sub

    Public Overrides Sub UnhandledException(exception As Exception)
        UsageProxy.AutomateWorks6.UsageRecorder.RecordException(exception)
    End Sub
End Class
