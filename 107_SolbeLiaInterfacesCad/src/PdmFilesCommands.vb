Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm add file command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmAddFile)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmAddFileCommand

    Inherits PdmFileCommand

    ''' <summary>
    ''' Gets or sets the source file Path.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property SourcePath As String

    ''' <summary>
    ''' Gets the effective source file path.
    ''' </summary>
    ''' <returns></returns>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.DisplayName("Effective source file name")>
    <System.ComponentModel.Description("Actual filename used as source file path.")>
    Public ReadOnly Property EffectiveSourcePath As String
        Get
            ' Resolved on every read and not serialized; only SourcePath is stored.
            Return Command.GetEffectiveFileName(Me.SourcePath)
        End Get
    End Property

    ''' <summary>
    ''' Adding a file returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Replaces the PdmPath name from PdmFileCommand with the argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

End Class

''' <summary>
''' Represents the pdm add new file command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmAddNewFile)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmAddNewFileCommand

    Inherits PdmFileCommand


    ''' <summary>
    ''' Gets or sets the source file Path
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property SourcePath As String

    ''' <summary>
    ''' Gets the effective source file path.
    ''' </summary>
    ''' <returns></returns>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.DisplayName("Effective source file name")>
    <System.ComponentModel.Description("Actual filename used as source file path.")>
    Public ReadOnly Property EffectiveSourcePath As String
        Get
            ' Identical to PdmAddFileCommand.EffectiveSourcePath. The two classes share no
            ' base beyond PdmFileCommand, so each keeps its own copy.
            Return Command.GetEffectiveFileName(Me.SourcePath)
        End Get
    End Property

    ''' <summary>
    ''' Adding a new file returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Replaces the PdmPath name from PdmFileCommand with the argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


End Class

''' <summary>
''' Represents the pdm add files command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmAddFiles)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmAddFilesCommand

    Inherits PdmFolderCommand


    ''' <summary>
    ''' Gets or sets the SourcePath.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property SourcePath As String

    ''' <summary>
    ''' Gets or sets the IncludeSubfolders.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property IncludeSubfolders As Boolean

    ''' <summary>
    ''' Gets or sets the Filters.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property Filters As IEnumerable(Of String)

    ''' <summary>
    ''' Replaces the folder path from PdmFolderCommand with the argument-based string.
    ''' SourcePath and Filters do not change this override.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Adding files returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

End Class
