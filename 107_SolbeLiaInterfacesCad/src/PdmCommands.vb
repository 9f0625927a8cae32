Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm login command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmLogin)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmLoginCommand
    Inherits PdmCommand


    ''' <summary>
    ''' A login carries no PdmPath, so the name comes from the command arguments.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the UserName
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property UserName As String

    ''' <summary>
    ''' Gets or sets the Password
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property Password As String

End Class

''' <summary>
''' Represents the pdm windows login command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmLoginWindows)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmLoginWindowsCommand
    Inherits PdmLoginCommand

    ''' <summary>
    ''' Inherits UserName and Password from PdmLoginCommand. Only the command type differs, and
    ''' ObjectName is overridden again with the same expression.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

End Class

''' <summary>
''' Represents the object which defines the pdm file commands interface.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class PdmFileCommand
    Inherits DocumentPrefixCommand
    Implements IPdmCommand, IPdmPathCommand


    ''' <summary>
    ''' Gets or sets the vault 
    ''' </summary>
    ''' <returns></returns>
    <System.Runtime.Serialization.DataMember()>
    <CommandArgument(True)>
    <Value(True)>
    Public Property Vault As String Implements IPdmCommand.Vault


    ''' <summary>
    ''' Gets or sets the PDM file path.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()>
    <CommandArgument(True)>
    <ObjectName(True)>
    Public Property PdmPath As String Implements IPdmPathCommand.PdmPath


    ''' <summary>
    ''' Gets the effective pdm path.
    ''' </summary>
    ''' <returns></returns>
    <System.ComponentModel.Category("Behavior")>
    <System.ComponentModel.DisplayName("Effective pdm file name")>
    <System.ComponentModel.Description("Actual filename used as pdm file path.")>
    Public ReadOnly Property EffectivePdmPath As String
        Get
            ' Computed on every read and carries no DataMember, so it is never serialized.
            ' Only PdmPath is stored with the command.
            Return SolbeLia.Interfaces.Cad.Command.GetEffectiveFileName(Me.PdmPath)
        End Get
    End Property

    ''' <summary>
    ''' File commands return no result value unless a subclass overrides this.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The default object name is the raw PdmPath, not EffectivePdmPath. Most concrete
    ''' subclasses override it with the argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.PdmPath
        End Get
    End Property

End Class

''' <summary>
''' Represents the object which defines the pdm folder commands interface.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class PdmFolderCommand
    Inherits PdmCommand
    Implements IPdmPathCommand


    ''' <summary>
    ''' Gets or sets the PDM folder
    ''' </summary>
    ''' <returns></returns>
    <System.Runtime.Serialization.DataMember()>
    <CommandArgument(True)>
    <ObjectName(True)>
    Public Property PdmPath As String Implements IPdmPathCommand.PdmPath


    ''' <summary>
    ''' Folder commands default to the folder path as their name. Every subclass shown here
    ''' overrides this.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.PdmPath
        End Get
    End Property

End Class
