' Describes a jump to a row of a command sheet. It holds a row number and a sheet name, both
' marked as data members and command arguments.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<SelectionTypeAttribute(SelectionType.Document)>
<CommandTypeAttribute(CommandType.GoTo)>
<SelectionTypeAttribute(SelectionType.Unknown)>
Public Class GotoCommandInfo
  Inherits JobExecutionCommandInfo

  Private _rowNumber As Integer
  Private _commandSheetName As String

  Public Sub New()
  End Sub

  <CommandArgument>
  <DataMember>
  <Description("Row number to jump to.")>
  <DisplayName("Row number")>
  <Category("Behavior")>
  Public Property RowNumber As Integer
    Get
      Return _rowNumber
    End Get
    Set(value As Integer)
      _rowNumber = value
    End Set
  End Property

  <Description("Command sheet to jump to.")>
  <Category("Behavior")>
  <DataMember>
  <DisplayName("Command sheet name")>
  <CommandArgument>
  Public Property CommandSheetName As String
    Get
      Return _commandSheetName
    End Get
    Set(value As String)
      _commandSheetName = value
    End Set
  End Property

  ''' <summary>
  ''' ObjectName reports the target sheet name, which stays Nothing until it is set.
  ''' </summary>
  Public Overrides ReadOnly Property ObjectName As String
    Get
      Return _commandSheetName
    End Get
  End Property

  ''' <summary>
  ''' Value returns the row number boxed as an Integer; it is 0 when never assigned.
  ''' </summary>
  Public Overrides ReadOnly Property Value As Object
    Get
      Return _rowNumber
    End Get
  End Property
End Class
