' Turns the dimension-setting command into a read of the dimension. It passes 0.0 as the initial
' value and makes WaitUntilCompleted and WriteValueToSource return True unconditionally.
Imports System.Runtime.Serialization

<CommandTypeAttribute(CommandType.ReadValue)>
<DataContract>
<SelectionTypeAttribute(SelectionType.Parameter)>
Public Class ReadDimensionCommandInfo
  Inherits DimensionCommandInfo

  Public Sub New()
  End Sub

  Public Sub New(dimensionName As String)
    ' Name resolution still comes from DimensionCommandInfo.EffectiveDimensionName, so a read
    ' resolves dimension names the same way a set does.
    MyBase.New(dimensionName, 0.0)
  End Sub

  Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides ReadOnly Property WriteValueToSource As Boolean
    Get
      Return True
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Read dimension {1} value", Index, DimensionName)
  End Function
End Class
