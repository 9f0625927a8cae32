' Describes a command that sets a named dimension to a numeric value, with DimensionName and
' DimensionValue as the serialized data. EffectiveDimensionName derives the name used at execution
' by replacing a trailing file name with the file-name part of its effective form.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text

<CommandTypeAttribute(CommandType.Dimension)>
<DataContract>
<SelectionTypeAttribute(SelectionType.Parameter)>
Public Class DimensionCommandInfo
  Inherits DocumentPrefixCommandInfo

  Private _dimensionName As String
  Private _value As Double

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Leaves the base class at its parameterless constructor, so only the dimension data is set
  ''' here.
  ''' </summary>
  Public Sub New(dimensionName As String, dimensionValue As Double)
    _dimensionName = dimensionName
    _value = dimensionValue
  End Sub

  <Description("Name of the dimension to be set.")>
  <DataMember>
  <DisplayName("Dimension name")>
  <Category("Behavior")>
  Public Property DimensionName As String
    Get
      Return _dimensionName
    End Get
    Set(value As String)
      _dimensionName = value
    End Set
  End Property

  <Description("New value of the dimension.")>
  <Category("Behavior")>
  <DisplayName("Dimension value")>
  <DataMember>
  Public Property DimensionValue As Double
    Get
      Return _value
    End Get
    Set(value As Double)
      _value = value
    End Set
  End Property

  ''' <summary>
  ''' Null or empty names come back unchanged. Otherwise only the text after the last '@' is
  ''' examined, and it is replaced only when it has a file extension.
  ''' </summary>
  <Description("Dimension name to use when executing command")>
  <Category("Behavior")>
  <DisplayName("Effective dimension name")>
  Public ReadOnly Property EffectiveDimensionName As String
    Get
      If String.IsNullOrEmpty(DimensionName) Then
        Return DimensionName
      End If
      Dim atIndex As Integer = DimensionName.LastIndexOf("@"c)
      ' An '@' at index 0 fails this test, so a name such as '@Part.sldprt' is returned as is.
      If atIndex > 0 Then
        Dim extension As String
        Dim fileName As String = DimensionName.Substring(atIndex + 1)
        extension = Path.GetExtension(fileName)
        If String.IsNullOrEmpty(extension) Then
          Return DimensionName
        End If
        Dim builder As New StringBuilder()
        builder.Append(DimensionName.Substring(0, atIndex + 1))
        builder.Append(Path.GetFileName(GetEffectiveFileName(fileName)))
        Return builder.ToString()
      End If
      Return DimensionName
    End Get
  End Property

  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return DimensionName
    End Get
  End Property

  ''' <summary>
  ''' Value boxes the Double, so callers receive an Object holding a Double.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return _value
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Set dimension {1} to {2}", Index, DimensionName, DimensionValue)
  End Function
End Class
