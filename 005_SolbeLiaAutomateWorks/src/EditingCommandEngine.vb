' Command engine that passes commands through without running them: its ExecuteCommand returns the
' given command without calling the base implementation or ExecuteLocalCommand.
Imports SolbeLia.Interfaces.Cad

Public Class EditingCommandEngine
    Inherits CommandEngine

    ''' <summary>
    ''' prepareCommmand is optional and is forwarded to the base constructor ahead of usageRecorder.
    ''' </summary>
    Public Sub New(ByVal application As Application, ByVal source As CommandSource, usageRecorder As UsageRecorder, Optional ByVal prepareCommmand As Func(Of Command, Command) = Nothing)
        MyBase.New(application, source, prepareCommmand, usageRecorder)
    End Sub

    Protected Overrides Function ExecuteCommand(ByVal info As Command, ByVal token As Threading.CancellationToken) As Command
        Return info
    End Function

End Class
