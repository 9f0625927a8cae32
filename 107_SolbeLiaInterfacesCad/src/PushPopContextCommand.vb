''' <summary>
''' PushContextCommand and PopContextCommand are a pair of commands that take no arguments. Each
''' returns Nothing for both ObjectName and Value, and ToString shows only the command index and the
''' push or pop action.
''' </summary>
<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.PushContext)>
Public Class PushContextCommand
    Inherits Command

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Nothing rather than an empty string, so the command has no target object.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Push context doesn't require a value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: PushContext", Index)
    End Function
End Class

<System.Runtime.Serialization.DataContract>
<CommandType(CommandType.PopContext)>
Public Class PopContextCommand
    Inherits Command

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ObjectName As String
        Get
            ' Same as push: there is no object name and no value, so the command differs from its
            ' partner only by its CommandType.
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Pop context doesn't require a value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: PopContext", Index)
    End Function
End Class
