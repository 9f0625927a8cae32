' Executes a SetDefaultValueCommand by registering it with the engine that created it, so that
' engine's ApplyDefaultValues writes the value onto later matching commands.
Imports System.Threading

Friend Class SetDefaultValueCommandImplementation : Inherits TypedCommandImplementation(Of SetDefaultValueCommand)
    Private ReadOnly _engine As CommandEngineBase

    Friend Sub New(ByVal info As SetDefaultValueCommand, ByVal engine As CommandEngineBase)
        MyBase.New(info)
        _engine = engine
    End Sub

    Public Overrides Sub Execute(ByVal token As CancellationToken)
        ' Stops before registering when the property cannot be resolved, so ApplyDefaultValues is
        ' never handed a default without a property.
        If Command.Property Is Nothing Then
            Throw New InvalidOperationException(
                                    String.Format("Failed to set default value: No such property: {0}.{1}", Command.CommandTypeName, Command.PropertyName))
        End If

        _engine.SetDefaultValue(Command)
    End Sub
End Class
