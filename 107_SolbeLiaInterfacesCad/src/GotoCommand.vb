' Job command naming a jump target: a row number and a command sheet, optionally in another
' workbook. It also carries a flag to close that workbook on return. The sheet setter splits a
' bracketed workbook prefix into WorkbookPath. ObjectName gives the sheet name and Value the row.
' WaitUntilCompleted is always True.
Imports System.ComponentModel
Imports System.Runtime.Serialization

<CommandType(CommandType.GoTo)>
<SelectionType(SelectionType.Unknown)>
Public Class GotoCommand
    Inherits JobExecutionCommand

#Region "Fields"

    ''' <summary>
    ''' Defaults to row 2 when no row number is assigned.
    ''' </summary>
    Private _rowNumber As Int32 = 2
    Private _commandSheetName As String
    Private _workbookPath As String
    Private _closeWorkbook As Boolean = False

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property WaitUntilCompleted As Boolean
        Get
            Return True
        End Get
    End Property

    <DataMember>
    <CommandArgument>
    <Value(True)>
    <Category("Behavior")>
    <DisplayName("Row number")>
    <Description("Row number to jump to.")>
    Public Property RowNumber As Int32
        Get
            Return _rowNumber
        End Get
        Set(value As Int32)
            _rowNumber = value
        End Set
    End Property

    <DataMember>
    <CommandArgument>
    <ObjectName(True)>
    <Category("Behavior")>
    <DisplayName("Command sheet name")>
    <Description("Command sheet to jump to. Use [WorkbookName.xlsx]SheetName syntax to reference sheets in other workbooks.")>
    Public Property CommandSheetName As String
        Get
            Return _commandSheetName
        End Get
        Set(value As String)
            ' "[Book.xlsx]Sheet1" finds ']' at index 10, giving WorkbookPath "Book.xlsx" and sheet
            ' "Sheet1". "[]Sheet1" gives an empty WorkbookPath.
            If (Not value Is Nothing) AndAlso value.StartsWith("[") Then
                Dim i As Int32 = value.IndexOf("]"c)
                ' Index 0 holds '[', so this test only rejects -1, the case where no ']' is found.
                If i > 0 Then
                    _workbookPath = value.Substring(1, i - 1)
                    _commandSheetName = value.Substring(i + 1)
                    Exit Property
                End If
            End If
            ' Reached for Nothing, unbracketed names, or '[' without ']'. These clear WorkbookPath
            ' and keep the whole value as the sheet name, bracket included.
            _workbookPath = Nothing
            _commandSheetName = value
        End Set
    End Property
    ''' <summary>
    ''' Has no setter; it changes only as a side effect of assigning CommandSheetName.
    ''' </summary>
    Public ReadOnly Property WorkbookPath As String
        Get
            Return _workbookPath
        End Get
    End Property


    <DataMember>
    <CommandArgument>
    <Category("Behavior")>
    <DisplayName("Close workbook")>
    <Description("If set to True, the external workbook will be closed after returning from it.")>
    Public Property CloseWorkbook As Boolean
        Get
            Return _closeWorkbook
        End Get
        Set(value As Boolean)
            _closeWorkbook = value
        End Set
    End Property

    Public Overrides ReadOnly Property ObjectName As String
        Get
            Return _commandSheetName
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return _rowNumber
        End Get
    End Property

#End Region

End Class
