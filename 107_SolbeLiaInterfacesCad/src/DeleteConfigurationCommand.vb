Imports System.ComponentModel

''' <summary>
''' Deletes configurations of a document. Unlike other delete commands, it reports a value.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.DeleteConfiguration)> _
<Description("Delete a configuration.")> _
<SelectionType(SelectionType.Document)>
Public Class DeleteConfigurationCommand
    Inherits DeleteCommand
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new command to delete a configuration based on a selection.
    ''' </summary>
    ''' <param name="selectionName">The full path of the item to delete.</param>
    ''' <param name="configurationName">Configuration to delete if both of delete all or selection name are blank.</param>
    ''' <param name="deleteAll">Indicates that all configurations should be deleted.</param>
    ''' <param name="newActiveConfigurationName">Configuration to activate after deleting one.</param>
    Public Sub New(ByVal selectionName As String, configurationName As String, deleteAll As Boolean, newActiveConfigurationName As String)
        MyBase.New(selectionName)
        _configurationName = configurationName
        _deleteAll = deleteAll
        _newActiveConfigurationName = newActiveConfigurationName
    End Sub

    Private _newActiveConfigurationName As String

    <System.Runtime.Serialization.DataMember()>
    <CommandArgument()>
    Public Property NewActiveConfigurationName As String
        Get
            Return _newActiveConfigurationName
        End Get
        Set(value As String)
            _newActiveConfigurationName = value
        End Set
    End Property

    Private _deleteAll As Boolean

    <System.Runtime.Serialization.DataMember()>
    <CommandArgument()>
    Public Property DeleteAllConfigurations As Boolean
        Get
            Return _deleteAll
        End Get
        Set(value As Boolean)
            _deleteAll = value
        End Set
    End Property

    Private _configurationName As String

    <System.Runtime.Serialization.DataMember(), CommandArgument(), [Value](True)>
    Public Property ConfigurationName As String
        Get
            Return _configurationName
        End Get
        Set(value As String)
            _configurationName = value
        End Set
    End Property

    ''' <summary>
    ''' Built from the command arguments through GetCommandArgumentString, with no name list.
    ''' </summary>
    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return GetCommandArgumentString(CommandArgumentStringType.ObjectName, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Overrides the empty value from DeleteCommand, so the configuration name is reported.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Object
        Get
            Return _configurationName
        End Get
    End Property

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

End Class
