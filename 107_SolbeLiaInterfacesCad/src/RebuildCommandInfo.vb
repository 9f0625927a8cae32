' Describes a rebuild of the model, carrying one serialized flag, DoForceRebuild, that is exposed
' as the command's Value and shown by ToString.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<CommandTypeAttribute(CommandType.Rebuild)>
<DataContract>
<SelectionTypeAttribute(SelectionType.Document)>
Public Class RebuildCommandInfo
  Inherits ModelingCommandInfo

  Private _doForceRebuild As Boolean

  Public Sub New()
  End Sub

  Public Sub New(doForceRebuild As Boolean)
    _doForceRebuild = doForceRebuild
  End Sub

  <CommandArgument(True)>
  <DataMember>
  Public Property DoForceRebuild As Boolean
    Get
      Return _doForceRebuild
    End Get
    Set(value As Boolean)
      _doForceRebuild = value
    End Set
  End Property

  ''' <summary>
  ''' A rebuild names no object, so an empty string is returned rather than Nothing.
  ''' </summary>
  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return String.Empty
    End Get
  End Property

  ''' <summary>
  ''' Value boxes the Boolean flag, which is False unless set through the constructor or the
  ''' property.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return _doForceRebuild
    End Get
  End Property

  Public Overrides Function ToString() As String
    Return String.Format("Command {0}: Rebuild, Force= {1}", Index, DoForceRebuild)
  End Function
End Class
