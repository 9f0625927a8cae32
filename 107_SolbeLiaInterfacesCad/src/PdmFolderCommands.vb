Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm set folder variables command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmSetFolderVariables)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmSetFolderVariablesCommand

    Inherits PdmFolderCommand

    ''' <summary>
    ''' Replaces the folder path from PdmFolderCommand with the argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Setting variables returns no result value. Variables is tied to VariablesListName
    ''' through ListPropertyName, so the values may come from a named list.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Variables.
    ''' </summary>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    <ListPropertyName("VariablesListName")>
    Public Property Variables As IDictionary(Of String, String)

    ''' <summary>
    ''' Gets or sets the list name from which the variables are read from
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property VariablesListName As String

End Class

''' <summary>
''' Represents the pdm set folder variable command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmSetFolderVariable)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmSetFolderVariableCommand

    Inherits PdmFolderCommand

    ''' <summary>
    ''' Single-variable counterpart of PdmSetFolderVariablesCommand. It takes one name and value
    ''' instead of a dictionary or list.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Setting a variable returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the variable name.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property VariableName As String

    ''' <summary>
    ''' Gets or sets the variable value.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property VariableValue As String

End Class
