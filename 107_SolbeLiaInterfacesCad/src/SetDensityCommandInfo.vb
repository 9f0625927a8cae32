' Describes setting the density of a selected component, storing the number in Density and
' returning it boxed as Value.
Imports System.Runtime.Serialization

<DataContract>
<CommandTypeAttribute(CommandType.Density)>
<SelectionTypeAttribute(SelectionType.Component)>
Public Class SetDensityCommandInfo
  Inherits SelectionCommandInfo

  Private _density As Double

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, density As Double)
    MyBase.New(selectionName)
    _density = density
  End Sub

  <DataMember>
  Public Property Density As Double
    Get
      Return _density
    End Get
    Set(value As Double)
      _density = value
    End Set
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      Return _density
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Set density of {1} to {2}", Index, SelectionName, Density)
  End Function

  ''' <summary>
  ''' Component paths are resolved through ComponentSelectionName, so each 'component@file' segment
  ''' uses its effective names.
  ''' </summary>
  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      Return ComponentSelectionName(SelectionName)
    End Get
  End Property
End Class
