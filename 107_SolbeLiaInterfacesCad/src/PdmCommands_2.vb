Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm check in files command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmCheckInFiles)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmCheckInFilesCommand

    Inherits PdmFolderCommand

    ''' <summary>
    ''' Replaces the folder path from PdmFolderCommand.ObjectName with the argument-based
    ''' string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Checking in returns no result value; the comment is passed as an argument only.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the IncludeSubfolders.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()>
    Public Property IncludeSubfolders As Boolean

    ''' <summary>
    ''' Gets or sets the comment.
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Comment As String

End Class


''' <summary>
''' Represents the pdm create folder command.
''' </summary>
<CommandType(CommandType.PdmCreateFolder)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmCreateFolderCommand
    Inherits PdmFolderCommand


    ''' <summary>
    ''' Same argument-based object name as the other folder commands.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


End Class

''' <summary>
''' Abstract base for the revision and version copy commands. It has no CommandType or
''' SelectionType of its own, so the subclasses supply them. The Refs flags are independent
''' Booleans, and no combination of them is checked here. Revision is a string while Version is
''' an integer, so an unset Version deserializes as 0.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class PdmGetFileCopyCommand
    Inherits PdmFileCommand

    ''' <summary>
    ''' Gets or sets the DisableRefresh flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property DisableRefresh As Boolean

    ''' <summary>
    ''' Gets or sets the ForPreview flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property ForPreview As Boolean

    ''' <summary>
    ''' Gets or sets the MakeReadOnly flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property MakeReadOnly As Boolean

    ''' <summary>
    ''' Gets or sets the Refs flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Refs As Boolean

    ''' <summary>
    ''' Gets or sets the RefsOnlyMissing flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property RefsOnlyMissing As Boolean

    ''' <summary>
    ''' Gets or sets the RefsOverwriteLocked flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property RefsOverwriteLocked As Boolean

    ''' <summary>
    ''' Gets or sets the RefsLatestVersion flag.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property RefsLatestVersion As Boolean

    ''' <summary>
    ''' Shared by both copy commands. It replaces the PdmPath name from PdmFileCommand with the
    ''' argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Fetching a copy returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property


End Class

''' <summary>
'''  Represents the pdm get file revision copy command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmGetFileRevisionCopy)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmGetFileRevisionCopyCommand
    Inherits PdmGetFileCopyCommand

    ''' <summary>
    ''' Gets or sets the Revision.
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Revision As String


End Class

''' <summary>
''' Represents the pdm get file version copy command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmGetFileVersionCopy)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmGetFileVersionCopyCommand
    Inherits PdmGetFileCopyCommand


    ''' <summary>
    ''' Gets or sets the Version.
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Version As Integer


End Class
