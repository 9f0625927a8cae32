' Carries a message and a comment as serialized command arguments, storing each in one backing
' field that both its public property and a base-class override read.
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.Comment)>
Partial Public Class CommentCommand : Inherits JobExecutionCommand
    ''' <summary>
    ''' Both fields start as Nothing, so ObjectName and Value return Nothing until Message or
    ''' Comment is set.
    ''' </summary>
    Private _message As String
    Private _comment As String

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns the field that Comment writes, so setting Comment changes Value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _comment
        End Get
    End Property

    ''' <summary>
    ''' Returns the field that Message writes, so setting Message changes ObjectName.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _message
        End Get
    End Property

    ''' <summary>
    ''' The ObjectName and Value attributes mark which override reads this property's field.
    ''' </summary>
    <CommandArgument>
    <ObjectName>
    Public Property Message As String
        Get
            Return _message
        End Get
        Set(value As String)
            _message = value
        End Set
    End Property

    <CommandArgument>
    <Value>
    Public Property Comment As String
        Get
            Return _comment
        End Get
        Set(value As String)
            _comment = value
        End Set
    End Property
End Class
