''' <summary>
''' Job command of the Return type that carries no arguments. ObjectName and Value are both Nothing,
''' and WaitUntilCompleted is always True.
''' </summary>
<CommandType(CommandType.Return)>
<SelectionType(SelectionType.Unknown)>
Public Class ReturnCommand
    Inherits JobExecutionCommand

    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property
End Class
