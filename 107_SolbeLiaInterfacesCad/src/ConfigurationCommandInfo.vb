' Describes a command that switches the selected component to a named configuration. The target is
' kept in SelectionName and the configuration in ConfigurationName.
Imports System.Runtime.Serialization

<SelectionTypeAttribute(SelectionType.Configuration)>
<DataContract>
<CommandTypeAttribute(CommandType.Configuration)>
Public Class ConfigurationCommandInfo
  Inherits SelectionCommandInfo

  Private _configurationName As String

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, configurationName As String)
    MyBase.New(selectionName)
    _configurationName = configurationName
  End Sub

  <DataMember>
  Public Property ConfigurationName As String
    Get
      Return _configurationName
    End Get
    Set(value As String)
      _configurationName = value
    End Set
  End Property

  ''' <summary>
  ''' Value exposes the configuration name as the command's payload.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return _configurationName
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Set configuration of {1} to {2}", Index, SelectionName, ConfigurationName)
  End Function

  ''' <summary>
  ''' Rewrites the selection path segment by segment through ComponentSelectionName, so its
  ''' component and file names take their effective forms.
  ''' </summary>
  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      Return ComponentSelectionName(SelectionName)
    End Get
  End Property
End Class
