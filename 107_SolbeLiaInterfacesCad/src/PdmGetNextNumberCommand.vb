' Describes a command that takes a number generator name and carries the generated number back in
' NewNumber. Value returns that same number, and the command reports fixed True for both
' WaitUntilCompleted and WriteValueToSource.
Imports SolbeLia.Interfaces.Application


''' <summary>
''' Represents the pdm get next number command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmGetNextNumber)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmGetNextNumberCommand

    Inherits PdmCommand


    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            ' Reads the backing field directly, so Value and NewNumber always agree.
            Return Me._newNumber
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the number generator name.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property NumberGeneratorName As String


    ''' <summary>
    ''' The generated number.
    ''' </summary>
    ''' <returns></returns>
    <System.Runtime.Serialization.DataMember()>
    <Value(True)>
    Public Property NewNumber As String
        Set(value As String)
            Me._newNumber = value
        End Set
        Get
            Return Me._newNumber
        End Get
    End Property
    ''' <summary>
    ''' Shared backing store for NewNumber and Value, which stays Nothing until a number is
    ''' assigned.
    ''' </summary>
    Private _newNumber As String

    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            ' Fixed at True for every instance, independent of any argument.
            Return True
        End Get
    End Property


    Public Overrides ReadOnly Property WriteValueToSource As Boolean
        Get
            ' Also constant True, so the number in Value is always flagged to be written back.
            Return True
        End Get
    End Property

End Class
