''' <summary>
''' Comments serve as documentation for process commands. 
''' Comments are ignored when executed.
''' </summary>
<CommandType(CommandType.Comment)>
<SelectionType(SelectionType.Unknown)>
Partial Public Class CommentCommand
    Inherits JobExecutionCommand

#Region "Properties"

    ''' <summary>
    ''' Comments will be ignored and are not queued therefore.
    ''' </summary>
    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            ' The summary ties this fixed True to comments not being queued, whatever the comment
            ' text says.
            Return True
        End Get
    End Property

#End Region

End Class
