' Holds the shared suppression flag for two concrete commands, SuppressFeatureCommandInfo and
' SuppressComponentCommandInfo. The abstract base stores SuppressionValue and exposes it as Value.
' Each subclass chooses its ToString wording and how EffectiveSelectionName rewrites the selection
' path.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<System.Runtime.Serialization.DataContract()>
Public MustInherit Class SuppressCommandInfo
  Inherits SelectionCommandInfo

  ''' <summary>
  ''' True requests suppression and False the reverse action; the default is False.
  ''' </summary>
  Private _value As Boolean

  Protected Sub New()
  End Sub

  Protected Sub New(selectionName As String, suppressionValue As Boolean)
    MyBase.New(selectionName)
    _value = suppressionValue
  End Sub

  <DisplayName("Suppress")>
  <Category("Behavior")>
  <Description("New suppression value for the selection. True to suppress, False to unsuppress.")>
  <DataMember>
  Public Property SuppressionValue As Boolean
    Get
      Return _value
    End Get
    Set(value As Boolean)
      _value = value
    End Set
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      Return _value
    End Get
  End Property
End Class

''' <summary>
''' Feature selections go through FeatureSelectionName, so the leading feature name is kept and only
''' the component and file parts are rewritten.
''' </summary>
<CommandTypeAttribute(CommandType.SuppressFeature)>
<DataContract>
<SelectionTypeAttribute(SelectionType.Feature)>
<Description("Suppress or unsuppress a feature.")>
Public Class SuppressFeatureCommandInfo
  Inherits SuppressCommandInfo

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, suppressionValue As Boolean)
    MyBase.New(selectionName, suppressionValue)
  End Sub

  Public Overrides Function ToString() As String
    If SuppressionValue Then
      Return String.Format("Command {0}: Suppress feature {1}", Index, SelectionName)
    End If
    ' A False flag is described as 'Unsuppress' for features.
    Return String.Format("Command {0}: Unsuppress feature {1}", Index, SelectionName)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      Return FeatureSelectionName(SelectionName)
    End Get
  End Property
End Class

''' <summary>
''' Component selections go through ComponentSelectionName. When SuppressionValue is False, the
''' description reads 'Resolve' rather than 'Unsuppress'.
''' </summary>
<Description("Suppress or unsuppress a component.")>
<SelectionTypeAttribute(SelectionType.Component)>
<DataContract>
<CommandTypeAttribute(CommandType.Suppress)>
Public Class SuppressComponentCommandInfo
  Inherits SuppressCommandInfo

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, suppressionValue As Boolean)
    MyBase.New(selectionName, suppressionValue)
  End Sub

  Public Overrides Function ToString() As String
    If SuppressionValue Then
      Return String.Format("Command {0}: Suppress component {1}", Index, SelectionName)
    End If
    Return String.Format("Command {0}: Resolve component {1}", Index, SelectionName)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      Return ComponentSelectionName(SelectionName)
    End Get
  End Property
End Class
