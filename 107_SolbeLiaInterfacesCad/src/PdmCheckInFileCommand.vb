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
    ''' Serialized only through the Flags property. Because its setter toggles bits, the result
    ''' depends on this field's state at the moment of each assignment.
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
            ' The setter toggles instead of assigning. If every bit of Value is already set,
            ' those bits are cleared; otherwise they are added. For example, with flags 0 and
            ' Value 2, the first assignment gives 2 and a second gives 0. Assigning zero
            ' changes nothing.
            If (Not (Me._flags.HasFlag(Value))) Then
                _flags.AddValue(Value)
            Else
                _flags.RemoveValue(Value)
            End If
        End Set
    End Property


End Class
