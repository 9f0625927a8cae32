' Describes assigning a material from a named material database to a selected component. The
' selection path is resolved the same way as in the other component commands.
Imports System.Runtime.Serialization

<DataContract>
<SelectionTypeAttribute(SelectionType.Component)>
<CommandTypeAttribute(CommandType.Material)>
Public Class SetMaterialCommandInfo
  Inherits SelectionCommandInfo

  Private _databaseName As String
  Private _materialName As String

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, databaseName As String, materialName As String)
    MyBase.New(selectionName)
    _databaseName = databaseName
    _materialName = materialName
  End Sub

  <DataMember>
  Public Property DatabaseName As String
    Get
      Return _databaseName
    End Get
    Set(value As String)
      _databaseName = value
    End Set
  End Property

  <DataMember>
  Public Property MaterialName As String
    Get
      Return _materialName
    End Get
    Set(value As String)
      _materialName = value
    End Set
  End Property

  ''' <summary>
  ''' Combines both names as 'material@database'. For MaterialName 'Steel' and DatabaseName
  ''' 'Library' this gives 'Steel@Library', and a Nothing part formats as empty text, giving for
  ''' example 'Steel@'.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return String.Format("{0}@{1}", _materialName, _databaseName)
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' ToString uses the same material@database order as Value.
    Dim format As String = "Command {0}: Set material of {1} to {2}@{3}"
    Return String.Format(format, Index, SelectionName, _materialName, _databaseName)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      Return ComponentSelectionName(SelectionName)
    End Get
  End Property
End Class
