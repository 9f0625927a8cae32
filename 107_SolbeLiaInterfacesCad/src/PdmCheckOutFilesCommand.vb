Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm check out files command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmCheckOutFiles)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmCheckOutFilesCommand

    Inherits PdmFolderCommand


    ''' <summary>
    ''' Replaces the folder path from PdmFolderCommand.ObjectName with the string built from the
    ''' command arguments.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Checking out a folder's files returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the IncludeSubfolders.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property IncludeSubfolders As Boolean

End Class
