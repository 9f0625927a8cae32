Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The command sheet of a configurator workbook: one step per row below the header row, until the
''' first row without a command. The columns are those whose headers carry the names AW_COMMAND,
''' AW_OBJECT, AW_VALUE, AW_STATUS, AW_COMMENT and AW_SKIP (A to F when the workbook has none).
''' A step's state is written to its status cell, and a failure's message to its comment cell.
''' </summary>
Public Class ExcelCommandSource
    Inherits CommandSource
    Implements ICommandFactory

    Public Const CommandSheetName As String = "SolidWorks"

    Private ReadOnly _workbook As IWorkbook
    Private ReadOnly _worksheetName As String
    Private ReadOnly _rows As Integer()
    Private ReadOnly _updateStatus As Boolean
    Private _commandColumn As Integer = 1
    Private _objectColumn As Integer = 2
    Private _valueColumn As Integer = 3
    Private _statusColumn As Integer = 4
    Private _commentColumn As Integer = 5
    Private _skipColumn As Integer = 6

    ''' <param name="rows">The rows to run, or Nothing for every row of the sheet.</param>
    ''' <param name="updateStatus">Whether the state of each step is written to its row.</param>
    Public Sub New(workbook As IWorkbook, worksheetName As String, rows As IEnumerable(Of Integer), updateStatus As Boolean)
        _workbook = workbook
        _worksheetName = If(String.IsNullOrEmpty(worksheetName), CommandSheetName, worksheetName)
        _rows = If(rows Is Nothing, Nothing, rows.ToArray())
        _updateStatus = updateStatus
    End Sub

    Public ReadOnly Property Workbook As IWorkbook
        Get
            Return _workbook
        End Get
    End Property

    Public ReadOnly Property WorksheetName As String
        Get
            Return _worksheetName
        End Get
    End Property

    Public Overrides ReadOnly Property RootDirectoryName As String
        Get
            Return Path.GetDirectoryName(_workbook.LocalPath)
        End Get
    End Property

    ''' <summary>
    ''' Finds the columns from the header names of the workbook.
    ''' </summary>
    Public Overrides Sub Open()
        _commandColumn = FindColumn("AW_COMMAND", _commandColumn)
        _objectColumn = FindColumn("AW_OBJECT", _objectColumn)
        _valueColumn = FindColumn("AW_VALUE", _valueColumn)
        _statusColumn = FindColumn("AW_STATUS", _statusColumn)
        _commentColumn = FindColumn("AW_COMMENT", _commentColumn)
        _skipColumn = FindColumn("AW_SKIP", _skipColumn)
    End Sub

    Private Function FindColumn(rangeName As String, defaultColumn As Integer) As Integer
        Try
            Using header = TryCast(_workbook.GetRange(rangeName, False), ISingleCellRange)
                If header IsNot Nothing AndAlso String.Equals(header.WorksheetName, _worksheetName, StringComparison.OrdinalIgnoreCase) Then
                    Return header.ColumnNumber
                End If
            End Using
        Catch ex As RangeNotFoundException
        End Try
        Return defaultColumn
    End Function

    ''' <summary>
    ''' Throws CommandSourceException when the workbook has no command sheet.
    ''' </summary>
    Public Overrides Sub Validate()
        Try
            Using cell = _workbook.GetRange(_worksheetName, 1, _commandColumn)
            End Using
        Catch ex As WorksheetNotFoundException
            Throw New CommandSourceException(String.Format("The workbook has no command sheet {0}.", _worksheetName), ex)
        End Try
    End Sub

    Public Overrides Sub Prepare()
    End Sub

    Public Overrides Function CreateEnumerator(token As CancellationToken) As CommandEnumerator
        Return New ExcelCommandEnumerator(Me, token)
    End Function

    ''' <summary>
    ''' Writes the state of a step to its status cell, the message of its failure to its comment
    ''' cell and, for a step that reads a value, the value to its value cell.
    ''' </summary>
    Public Overrides Sub UpdateSource(info As Command)
        If Not _updateStatus OrElse info.Index < 2 Then Return
        WriteCell(info.Index, _statusColumn, info.State.ToString())
        If info.State = CommandState.Failed AndAlso info.Exception IsNot Nothing Then
            WriteCell(info.Index, _commentColumn, info.Exception.Message)
        End If
        If info.State = CommandState.Executed AndAlso info.WriteValueToSource Then
            WriteCell(info.Index, _valueColumn, info.Value)
        End If
    End Sub

    ''' <summary>
    ''' Writes a step back to its row: object, value and comment.
    ''' </summary>
    Public Sub WriteCommand(info As Command)
        WriteCell(info.Index, _objectColumn, info.ObjectName)
        WriteCell(info.Index, _valueColumn, info.Value)
        If Not String.IsNullOrEmpty(info.Comment) Then WriteCell(info.Index, _commentColumn, info.Comment)
    End Sub

    Public Function CreateCommand(info As Command) As CommandImplementation Implements ICommandFactory.CreateCommand
        Return Nothing
    End Function

    Private Function ReadCell(row As Integer, column As Integer) As String
        Using cell = _workbook.GetRange(_worksheetName, row, column)
            Return Convert.ToString(cell.Value, CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Sub WriteCell(row As Integer, column As Integer, value As Object)
        Using cell = _workbook.GetRange(_worksheetName, row, column)
            cell.Value = value
        End Using
    End Sub

    ''' <summary>
    ''' The rows to run: the given ones, or every row from the second to the last with a command.
    ''' </summary>
    Friend Iterator Function GetRows() As IEnumerable(Of Integer)
        If _rows IsNot Nothing Then
            For Each row In _rows
                If row > 1 Then Yield row
            Next
            Return
        End If
        Dim current As Integer = 2
        While Not String.IsNullOrWhiteSpace(ReadCell(current, _commandColumn))
            Yield current
            current += 1
        End While
    End Function

    ''' <summary>
    ''' The step of a row, or Nothing when the row has no command. A step marked in the skip column
    ''' is disabled.
    ''' </summary>
    Friend Function ReadCommand(row As Integer) As Command
        Dim commandText As String = ReadCell(row, _commandColumn)
        If String.IsNullOrWhiteSpace(commandText) Then Return Nothing
        Dim info As Command = Parse(commandText.Trim(), ReadCell(row, _objectColumn), ReadCell(row, _valueColumn))
        info.Index = row
        info.Comment = ReadCell(row, _commentColumn)
        If Not String.IsNullOrWhiteSpace(ReadCell(row, _skipColumn)) Then info.IsDisabled = True
        info.SourceInfo = New ExcelCommandSourceInfo() With {
            .WorkbookName = Path.GetFileName(_workbook.FileName),
            .WorkbookPath = _workbook.LocalPath,
            .WorksheetName = _worksheetName,
            .RootDirectoryName = RootDirectoryName}
        Return info
    End Function

    ''' <summary>
    ''' Builds the step a row describes. The command cell names the command type, by its name
    ''' ("CopyFileCommand" or "CopyFile") or by its command type ("CopyFile"); an unknown name gives
    ''' an UnknownCommand. The object and value cells fill the properties marked ObjectName and
    ''' Value, or, written as "Name=value;Name=value", the arguments they name.
    ''' </summary>
    Public Shared Function Parse(commandText As String, objectText As String, valueText As String) As Command
        Dim commandType As Type = FindCommandType(commandText)
        If commandType Is Nothing Then
            Return New UnknownCommand() With {.CommandName = commandText, .ProposedObjectName = objectText, .ProposedValue = valueText}
        End If
        Dim info = DirectCast(Activator.CreateInstance(commandType), Command)
        AssignText(info, objectText, GetType(ObjectNameAttribute), Function(c) c.ObjectName)
        AssignText(info, valueText, GetType(ValueAttribute), Function(c) c.Value)
        info.Parse()
        Return info
    End Function

    Private Shared Function FindCommandType(commandText As String) As Type
        Dim candidates = Command.AllCommandTypes().Where(Function(t) Not t.IsAbstract AndAlso Not t.ContainsGenericParameters AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing).ToList()
        Dim byName = candidates.FirstOrDefault(Function(t) String.Equals(t.Name, commandText, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(t.Name, commandText & "Command", StringComparison.OrdinalIgnoreCase))
        If byName IsNot Nothing Then Return byName
        Return candidates.FirstOrDefault(Function(t) t IsNot GetType(UnknownCommand) AndAlso String.Equals(Command.GetLegacyCommandTypeName(t), commandText, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <param name="shown">What the command shows in the cell (ObjectName or Value); a command
    ''' whose properties carry no marker takes the text into the property that is shown there.</param>
    Private Shared Sub AssignText(info As Command, text As String, markerType As Type, shown As Func(Of Command, Object))
        If String.IsNullOrEmpty(text) Then Return
        Dim properties = info.GetType().GetProperties().Where(Function(p) p.CanWrite).ToList()
        Dim arguments = SplitArguments(text)
        If arguments IsNot Nothing AndAlso arguments.All(Function(a) FindArgument(properties, a.Key) IsNot Nothing) Then
            For Each argument In arguments
                SetText(info, FindArgument(properties, argument.Key), argument.Value)
            Next
            Return
        End If
        Dim marked = properties.FirstOrDefault(Function(p) Attribute.IsDefined(p, markerType))
        If marked Is Nothing AndAlso markerType Is GetType(ValueAttribute) Then
            marked = properties.FirstOrDefault(Function(p) p.Name = "RawValue")
        End If
        If marked Is Nothing Then marked = FindShownProperty(info, properties, shown)
        If marked IsNot Nothing Then SetText(info, marked, text)
    End Sub

    ''' <summary>
    ''' The writable text property whose value the command shows: each is given a probe value in
    ''' turn, and the one the command then shows is it.
    ''' </summary>
    Private Shared Function FindShownProperty(info As Command, properties As List(Of PropertyInfo), shown As Func(Of Command, Object)) As PropertyInfo
        Dim probe As String = Guid.NewGuid().ToString()
        For Each candidate In properties.Where(Function(p) p.PropertyType Is GetType(String) AndAlso p.CanRead AndAlso p.GetIndexParameters().Length = 0)
            Dim previous = candidate.GetValue(info)
            candidate.SetValue(info, probe)
            Dim found = Object.Equals(shown(info), probe)
            candidate.SetValue(info, previous)
            If found Then Return candidate
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' "A=1;B=2" gives A and B; text that is not such a list gives Nothing.
    ''' </summary>
    Private Shared Function SplitArguments(text As String) As List(Of KeyValuePair(Of String, String))
        If Not text.Contains("=") Then Return Nothing
        Dim result As New List(Of KeyValuePair(Of String, String))
        For Each part In text.Split(";"c)
            Dim separator = part.IndexOf("="c)
            If separator <= 0 Then Return Nothing
            result.Add(New KeyValuePair(Of String, String)(part.Substring(0, separator).Trim(), part.Substring(separator + 1)))
        Next
        Return result
    End Function

    Private Shared Function FindArgument(properties As List(Of PropertyInfo), name As String) As PropertyInfo
        Return properties.FirstOrDefault(Function(p)
                                             Dim argument = p.GetCustomAttribute(Of CommandArgumentAttribute)()
                                             If argument IsNot Nothing AndAlso String.Equals(argument.ArgumentName, name, StringComparison.OrdinalIgnoreCase) Then Return True
                                             Return String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase)
                                         End Function)
    End Function

    Private Shared Sub SetText(info As Command, target As PropertyInfo, text As String)
        Dim valueType = If(Nullable.GetUnderlyingType(target.PropertyType), target.PropertyType)
        Dim value As Object
        If valueType Is GetType(String) OrElse valueType Is GetType(Object) Then
            value = text
        ElseIf valueType.IsEnum Then
            value = [Enum].Parse(valueType, text, True)
        Else
            value = Convert.ChangeType(text, valueType, CultureInfo.InvariantCulture)
        End If
        target.SetValue(info, value)
    End Sub

End Class

''' <summary>
''' Reads the steps of an ExcelCommandSource row by row, as the engine asks for them.
''' </summary>
Public Class ExcelCommandEnumerator
    Inherits AutomateWorksCommandEnumerator

    Private ReadOnly _source As ExcelCommandSource
    Private ReadOnly _token As CancellationToken
    Private _rows As IEnumerator(Of Integer)
    Private _current As Command

    Friend Sub New(source As ExcelCommandSource, token As CancellationToken)
        _source = source
        _token = token
        _rows = source.GetRows().GetEnumerator()
    End Sub

    Public Overrides ReadOnly Property Current As Command
        Get
            Return _current
        End Get
    End Property

    Protected Overrides ReadOnly Property IEnumerator_Current As Object
        Get
            Return _current
        End Get
    End Property

    Public Overrides Function MoveNext() As Boolean
        While Not _token.IsCancellationRequested AndAlso _rows.MoveNext()
            _current = _source.ReadCommand(_rows.Current)
            If _current IsNot Nothing Then Return True
        End While
        _current = Nothing
        Return False
    End Function

    Protected Overrides Sub Reset()
        _rows = _source.GetRows().GetEnumerator()
        _current = Nothing
    End Sub

End Class
