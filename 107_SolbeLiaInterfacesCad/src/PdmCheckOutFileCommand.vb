' Defines two commands, check out and undo check out, which share the PdmFileCommand base and
' accept unknown, document or component selections. Each one overrides the inherited ObjectName,
' which returns PdmPath. The override returns the formatted object-name argument string instead,
' while PdmPath stays available through its own property.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm check out file command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmCheckOutFile)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmCheckOutFileCommand

    Inherits PdmFileCommand


    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


End Class

''' <summary>
''' Represents the pdm undo check out file command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmUndoCheckOutFile)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmUndoCheckOutFileCommand

    Inherits PdmFileCommand


    ''' <summary>
    ''' Same override as the check-out command, so both commands report their object name the same
    ''' way.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


End Class
