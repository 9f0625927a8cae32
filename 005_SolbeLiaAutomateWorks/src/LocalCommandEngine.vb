' Command engine that runs every command in-process: ExecuteCommand first lets the base
' implementation process the command, then passes the result to ExecuteLocalCommand.
Imports SolbeLia.Interfaces.Cad

Public Class LocalCommandEngine
    Inherits CommandEngine

    Public Sub New(ByVal application As Application, ByVal source As CommandSource, usageRecorder As UsageRecorder, Optional ByVal prepareCommmand As Func(Of Command, Command) = Nothing)
        MyBase.New(application, source, prepareCommmand, usageRecorder)
    End Sub

    Protected Overrides Function ExecuteCommand(ByVal info As Command, ByVal token As Threading.CancellationToken) As Command
        ' The base result replaces info, so any changes the base makes reach ExecuteLocalCommand.
        info = MyBase.ExecuteCommand(info, token)
        Return ExecuteLocalCommand(info, token)
    End Function

End Class
