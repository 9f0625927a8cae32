' Describes setting a custom property to a string value. The target is in SelectionName,
' optionally written as 'property@@component path', and the value is in PropertyValue, which is
' also returned as Value.
Imports System.Runtime.Serialization
Imports System.Text

<CommandTypeAttribute(CommandType.Attribute)>
<DataContract>
<SelectionTypeAttribute(SelectionType.CustomProperty)>
Public Class SetCustomPropertyCommandInfo
  Inherits SelectionCommandInfo

  Private _value As String

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String, attributeValue As String)
    MyBase.New(selectionName)
    _value = attributeValue
  End Sub

  <DataMember>
  Public Property PropertyValue As String
    Get
      Return _value
    End Get
    Set(value As String)
      _value = value
    End Set
  End Property

  Public Overrides ReadOnly Property Value As Object
    Get
      Return _value
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Set custom property {1} value to {2}", Index, SelectionName, PropertyValue)
  End Function

  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      If SelectionName.Contains("@@") Then
        Dim atIndex As Integer = SelectionName.IndexOf("@@", StringComparison.Ordinal)
        Dim propertyName As String = SelectionName.Substring(0, atIndex)
        Dim builder As StringBuilder
        ' An empty path after '@@' rewrites to an empty string, so 'Weight@@' stays 'Weight@@'.
        Dim componentPart As String = SelectionName.Substring(atIndex + 2)
        builder = New StringBuilder()
        builder.Append(propertyName)
        builder.Append("@@")
        builder.Append(ComponentSelectionName(componentPart))
        Return builder.ToString()
      End If
      Return SelectionName
    End Get
  End Property
End Class
