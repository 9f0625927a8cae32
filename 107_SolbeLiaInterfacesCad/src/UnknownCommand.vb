' Hidden command for the Unknown command type that keeps a command name plus a proposed object
' name and value, all as strings. ProposedObjectName and ProposedValue share backing fields with
' the read-only ObjectName and Value overrides. Setting a proposed property therefore changes what
' the base members return.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<DataContract>
<CommandType(CommandType.Unknown, IsHidden:=True)>
Public Class UnknownCommand : Inherits Command
    Private _commandName As String
    Private _objectName As String
    Private _value As String

    Public Sub New()
    End Sub

    <CommandArgument>
    <Value>
    <Category("Input")>
    <Description("Name of the command as specified in command sheet.")>
    Public Property CommandName As String
        Get
            Return _commandName
        End Get
        Set(value As String)
            _commandName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the string stored through ProposedValue as Object, and Nothing until that property
    ''' is set.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _value
        End Get
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _objectName
        End Get
    End Property

    ''' <summary>
    ''' Writable counterpart of ObjectName, since both read and write _objectName.
    ''' </summary>
    <CommandArgument>
    <ObjectName>
    Public Property ProposedObjectName As String
        Get
            Return _objectName
        End Get
        Set(value As String)
            _objectName = value
        End Set
    End Property

    <CommandArgument>
    <Value>
    Public Property ProposedValue As String
        Get
            Return _value
        End Get
        Set(value As String)
            _value = value
        End Set
    End Property
End Class
