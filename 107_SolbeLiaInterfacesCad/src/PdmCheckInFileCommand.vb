Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm check in file command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmCheckInFile)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmCheckInFileCommand

    Inherits PdmFileCommand


    ''' <summary>
    ''' Replaces the PdmPath-based ObjectName from PdmFileCommand with the string built from the
    ''' command arguments.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the comment
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    <Value(True)>
    Public Property Comment As String

    ''' <summary>
    ''' Serialized only through the Flags property.
    ''' </summary>
    Private _flags As PdmCheckInFileFlags

    <System.Runtime.Serialization.DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Flags As PdmCheckInFileFlags
        Get
            Return Me._flags
        End Get
        Set(Value As PdmCheckInFileFlags)
            Me._flags = Value
        End Set
    End Property


End Class
