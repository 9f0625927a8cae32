Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the pdm set file variable command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmSetFileVariable)>
<SelectionType(SelectionType.Unknown)>
<SelectionType(SelectionType.Document)> <SelectionType(SelectionType.Component)>
Public Class PdmSetFileVariableCommand

    Inherits PdmFileCommand


    ''' <summary>
    ''' Single-variable form. PdmSetFileVariablesCommand takes a dictionary or a named list
    ''' instead.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Returns no result value; the new value is passed in VariableValue only. The = False
    ''' initializer on AllConfigurations equals the Boolean default, so deserializing without
    ''' that member gives the same result.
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
    ''' Gets or sets the new the variable value.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property VariableValue As String

    ''' <summary>
    ''' Gets or sets the AllConfigurations flag.
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property AllConfigurations As Boolean = False

End Class

''' <summary>
''' Represents the pdm set file variables command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmSetFileVariables)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmSetFileVariablesCommand

    Inherits PdmFileCommand


    ''' <summary>
    ''' Replaces the PdmPath name from PdmFileCommand with the argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Returns no result value. Variables is tied to VariablesListName through
    ''' ListPropertyName, so the values may come from a named list.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the Variables.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    <ListPropertyName("VariablesListName")>
    Public Property Variables As IDictionary(Of String, String)

    ''' <summary>
    ''' Gets or sets the list name from which the variables are read from.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property VariablesListName As String


    ''' <summary>
    ''' Gets or sets the AllConfigurations flag.
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property AllConfigurations As Boolean = False

End Class

''' <summary>
''' Represents the pdm get file variables command.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmGetFileVariables)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmGetFileVariablesCommand

    Inherits PdmFileCommand


    ''' <summary>
    ''' Replaces the PdmPath name from PdmFileCommand with the argument-based string.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Results are not returned here. They go into Rows, which is written to the list named by
    ''' ResultListName. Rows has no DataMember, so read results are never serialized.
    ''' DataContractSerializer does not run property initializers, so a ResultListMode missing
    ''' from the data keeps the enum's zero value rather than Clear.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the name of the list the results are written to.
    ''' </summary>
    <System.Runtime.Serialization.DataMember()>
    Public Property ResultListName As String

    ''' <summary>
    ''' Gets or sets the Variables(Change,Value). Null value indicates, that the variable is not present in the file.
    ''' </summary>
    <ListPropertyName("ResultListName", ListPropertyType.Write)>
    <ListModePropertyName("ResultListMode")>
    Public Property Rows As IList(Of String())

    ''' <summary>
    ''' Gets or sets how the result list rows should be treated. By default, the List is cleared before the results are written. 
    ''' </summary>
    ''' <returns></returns>
    <CommandArgument(True)>
    <System.Runtime.Serialization.DataMember()>
    Public Property ResultListMode As ListMode = ListMode.Clear

End Class
