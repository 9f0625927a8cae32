''' <summary>
''' Switches the configuration of a document, component or drawing view. The configuration name is
''' the value.
''' </summary>
<System.Runtime.Serialization.DataContract()> _
<CommandType(CommandType.Configuration)> _
<SelectionType(SelectionType.Document)> _
<SelectionType(SelectionType.Component)> _
<SelectionType(SelectionType.DrawingView)>
Public Class ConfigurationCommand
    Inherits SelectionCommand

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new configuration command to change the configuration of a component based on a selection.
    ''' </summary>
    ''' <param name="selectionName">The full path of the item to change configuration.</param>
    ''' <param name="configurationName">The new value for the configuration.</param>
    Public Sub New(ByVal selectionName As String, ByVal configurationName As String)
        MyBase.New(selectionName)
        _configurationName = configurationName
    End Sub

    Private _configurationName As String

    ''' <summary>
    ''' Property that represents the configuration name of the command.
    ''' </summary>
    <CommandArgument(), [Value](True), System.Runtime.Serialization.DataMember()>
    Public Property ConfigurationName() As String
        Get
            Return Me._configurationName
        End Get
        Set(ByVal value As String)
            Me._configurationName = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the name as set. Nothing is passed through unchanged.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Value As Object
        Get
            Return _configurationName
        End Get
    End Property

    ''' <summary>
    ''' Shows the raw SelectionName, while execution uses the resolved EffectiveSelectionName.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Command {0}: Set configuration of {1} to {2}", Index, SelectionName, ConfigurationName)
    End Function

    Public Overrides ReadOnly Property EffectiveSelectionName As String
        Get
            Return ComponentSelectionName(SelectionName)
        End Get
    End Property

End Class
