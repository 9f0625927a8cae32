Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents the PdmExecuteTemplateCommand.
''' </summary>
<System.Runtime.Serialization.DataContract()>
<CommandType(CommandType.PdmExecuteTemplate)>
<SelectionType(SelectionType.Unknown)>
Public Class PdmExecuteTemplateCommand

    Inherits PdmFolderCommand


    ''' <summary>
    ''' Replaces the folder path from PdmFolderCommand with the string built from the command
    ''' arguments.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return Me.GetCommandArgumentString(Command.CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property


    ''' <summary>
    ''' Running a template returns no result value.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Gets or sets the Name of the template to be executed.
    ''' </summary>
    <CommandArgument()>
    <System.Runtime.Serialization.DataMember()>
    Public Property TemplateName As String

End Class
