Imports SolbeLia.Interfaces.Cad
''' <summary>
''' Abstract contract for recording sessions, commands and errors.
''' </summary>
Public MustInherit Class UsageRecorder
    ''' <summary>
    ''' Records the entire session for a single task.
    ''' </summary>
    ''' <returns>Disposable object used to dispose the session.</returns>
    Public MustOverride Function StartRecording() As IDisposable

    ''' <summary>
    ''' Records a single command executed.
    ''' </summary>
    ''' <returns>Disposable object used to dispose the session.</returns>
    Public MustOverride Function ExecutingCommand(info As Command) As IDisposable
    ''' <summary>
    ''' Records a single command executed.
    ''' </summary>
    Public MustOverride Sub StartedExecutingCommand(commandInfo As Command)
    ''' <summary>
    ''' Reports creation of a command, separate from its start and completion.
    ''' </summary>
    Public MustOverride Sub CommandCreated(commandInfo As Command)
    Public MustOverride Sub CompletedExecutingCommand(commandInfo As Command)

    ''' <summary>
    ''' Receives errors that reached no other handler, for recording.
    ''' </summary>
    Public MustOverride Sub UnhandledException(exception As Exception)
End Class
