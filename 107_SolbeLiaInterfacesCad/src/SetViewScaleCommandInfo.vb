' Describes changing the scale of a drawing view, storing the scale as a Double that is also
' exposed as Value.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<DataContract>
<SelectionTypeAttribute(SelectionType.DrawingView)>
<CommandTypeAttribute(CommandType.ViewScale)>
Public Class SetViewScaleCommandInfo
  Inherits SelectionCommandInfo

  Private _viewScale As Double

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, viewScale As Double)
    MyBase.New(selectionName)
    _viewScale = viewScale
  End Sub

  <Category("Behavior")>
  <Description("New view scale to be set.")>
  <DisplayName("View scale")>
  <DataMember>
  Public Property ViewScale As Double
    Get
      Return _viewScale
    End Get
    Set(value As Double)
      _viewScale = value
    End Set
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      Return _viewScale
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Set view scale of {1} to {2}", Index, SelectionName, ViewScale)
  End Function

  ''' <summary>
  ''' Drawing view names are passed through as typed. Unlike the component commands, no segment is
  ''' rewritten to effective component or file names.
  ''' </summary>
  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      Return SelectionName
    End Get
  End Property
End Class
