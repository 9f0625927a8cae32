' Job command with an error message and an enable flag. Per its attribute text, when enabled it
' stops execution and marks the job as failed. The message is reported as ObjectName and the flag
' as Value, and WaitUntilCompleted is always True.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<CommandType(CommandType.Fail)>
<SelectionType(SelectionType.Unknown)>
Public Class FailCommand
    Inherits JobExecutionCommand

#Region "Fields"

    ''' <summary>
    ''' Backing store shared by ErrorMessage and ObjectName, so the two never differ.
    ''' </summary>
    Private _errorMessage As String

#End Region

#Region "Properties"

    <DataMember>
    <CommandArgument>
    <ObjectName(True)>
    <Category("Behavior")>
    <DisplayName("Error message")>
    <Description("Error message to show to user.")>
    Public Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
        Set(value As String)
            _errorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Stored inverted in the inherited IsDisabled: setting True clears IsDisabled, and reading
    ''' reflects any change made there.
    ''' </summary>
    <DataMember>
    <CommandArgument>
    <Value(True)>
    <Category("Behavior")>
    <DisplayName("Is Enabled")>
    <Description("If set to True, stop execution and mark the job as failed.")>
    Public Property IsEnabled As Boolean
        Get
            Return Not IsDisabled
        End Get
        Set(value As Boolean)
            IsDisabled = Not value
        End Set
    End Property

    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _errorMessage
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return IsEnabled
        End Get
    End Property

#End Region

End Class
