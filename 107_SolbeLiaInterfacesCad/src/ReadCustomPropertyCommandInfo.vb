' Reuses the custom-property command to read a property rather than set it. It inherits the
' selection and PropertyValue storage, starts with an empty value, and overrides
' WaitUntilCompleted and WriteValueToSource to return True.
Imports System.Runtime.Serialization
Imports System.Text

<SelectionTypeAttribute(SelectionType.CustomProperty)>
<CommandTypeAttribute(CommandType.ReadAttribute)>
<DataContract>
Public Class ReadCustomPropertyCommandInfo
  Inherits SetCustomPropertyCommandInfo

  Public Sub New()
  End Sub

  Public Sub New(selectionName As String)
    ' String.Empty fills PropertyValue because a read command has no value to supply at
    ' construction.
    MyBase.New(selectionName, String.Empty)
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
    Return String.Format("Command {0}: Read custom property {1} value", Index, SelectionName)
  End Function

  ''' <summary>
  ''' Applies the same split as SetCustomPropertyCommandInfo. The text before the first '@@' is the
  ''' property name and is kept, and the rest is a component path rewritten through
  ''' ComponentSelectionName. A name without '@@' is returned unchanged.
  ''' </summary>
  Public Overrides ReadOnly Property EffectiveSelectionName As String
    Get
      If SelectionName.Contains("@@") Then
        Dim atIndex As Integer = SelectionName.IndexOf("@@", StringComparison.Ordinal)
        Dim propertyName As String = SelectionName.Substring(0, atIndex)
        Dim builder As StringBuilder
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
