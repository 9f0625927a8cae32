' BomRow holds one bill-of-materials row: its identity fields, a quantity, an ordered list of
' named variables and its child rows, which together form a tree. Variables added through
' AddVariable feed the name lookup, the display-name template, and the text and CSV output.
' Another row can be compared with this one through a list of comparison rules, either as a yes/no
' answer or as a list of the descriptions of failing rules. The tree is exposed through
' ITreeConvertable via Level and Children.
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

Public Class BomRow
    Implements ITreeConvertable
    Implements IEpdmBomRow

    Public Sub New()
        ' RawValues starts as an empty dictionary so entries can be added without a null check,
        ' though its setter can still replace it.
        RawValues = New Dictionary(Of String, Object)
    End Sub

    Public Property FileId As Integer Implements IEpdmBomRow.FileId
    Public Property FilePath As String Implements IEpdmBomRow.FilePath
    Public Property SourceType As BomRowSourceType = BomRowSourceType.Unknown
    Public Property Name As String Implements IEpdmBomRow.Name
    Public Property Quantity As Double Implements IEpdmBomRow.Quantity
    Public Property Configuration As String Implements IEpdmBomRow.Configuration
    Public Property RowNumber As Integer Implements IEpdmBomRow.RowNumber
    Public Property StateName As String Implements IEpdmBomRow.StateName
    Public Property PartNumber As String Implements IEpdmBomRow.PartNumber
    Public Property ItemNumber As String
    ''' <summary>
    ''' Insertion order is kept and duplicate names are allowed; the output methods emit values in
    ''' this order.
    ''' </summary>
    Private ReadOnly _variables As New List(Of BomRowVariable)
    Private _displayName As String
    Private _level As Integer
    Private _rowStatus As RowStatus = RowStatus.Ok

    Public Sub AddVariable(name As String, value As Object)
        Dim rowVariable As New BomRowVariable
        rowVariable.Name = name
        rowVariable.Value = value
        _variables.Add(rowVariable)
    End Sub

    Public ReadOnly Property Variable(name As String) As IEpdmBomRowVariable Implements IEpdmBomRow.Variable
        Get
            ' Gives Nothing when no name matches; with duplicate names the earliest added variable
            ' wins.
            Return (From v In _variables Where String.Equals(v.Name, name, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property Variables As IEnumerable(Of IEpdmBomRowVariable) Implements IEpdmBomRow.Variables
        Get
            ' ToArray hands out a snapshot, so callers cannot change the row's own list through
            ' this property.
            Return _variables.ToArray
        End Get
    End Property

    Public Property RawValues As Dictionary(Of String, Object)

    Private ReadOnly _children As New List(Of BomRow)

    Public ReadOnly Property Children As List(Of BomRow)
        Get
            ' Returns the live list, so children are added by appending to it directly.
            Return _children
        End Get
    End Property

    Public Property Status As RowStatus Implements IEpdmBomRow.Status
        Get
            Return _rowStatus
        End Get
        Set(value As RowStatus)
            _rowStatus = value
        End Set
    End Property

    Public Property DisplayName As String
        Get
            ' An unset or empty template yields an empty string without parsing.
            If String.IsNullOrEmpty(_displayName) Then Return String.Empty

            Return ParseDisplayName(_variables, _displayName)
        End Get
        Set(value As String)
            _displayName = value
        End Set
    End Property

    Private Function ParseDisplayName(ByVal rowVariables As IEnumerable(Of BomRowVariable),
                                      setting As String) As String

        Dim parsedValue = String.Empty
        ' Each semicolon-separated token is either @QUANTITY or a variable name, both matched
        ' case-insensitively. For example, "@Quantity;Descr" with Quantity 2 and Descr = "Bolt"
        ' gives "2 Bolt". An unknown name adds an empty value, so "A;X;B" leaves a double space
        ' between A's and B's values, because Trim only strips the ends.
        Dim parts = setting.Split(";"c)
        For Each part In parts
            Dim value = String.Empty
            Select Case part.ToUpper
                Case "@QUANTITY"
                    ' The Double is turned into text with the current culture, so 2.5 may appear
                    ' as "2,5".
                    value = Quantity
                Case Else
                    Dim rowVariable As BomRowVariable =
                    (From v In rowVariables
                     Where String.Equals(v.Name, part, StringComparison.InvariantCultureIgnoreCase)).
                                                             FirstOrDefault
                    If Not rowVariable Is Nothing Then
                        value = rowVariable.Value
                    End If
            End Select
            parsedValue &= value & " "
        Next
        Return parsedValue.Trim
    End Function

    Public Overrides Function ToString() As String
        Dim value As New Text.StringBuilder
        ' The status prefix appears only for rows that are not Ok.
        If Not Status = RowStatus.Ok Then value.Append(String.Concat(Status.ToString, " "))
        value.Append(RowNumber & " - " & Level & " - " & Name & "(" & Configuration & "," & Quantity & "):")
        For Each v In _variables
            value.Append(" ")
            value.Append(v.Value)
        Next
        Return value.ToString
    End Function

    Public Shared ReadOnly Property CsvHeaders As String
        Get
            Return "RowNumber;Level;Name;Configuration;Quantity;VariableValues"
        End Get
    End Property

    Public Function ToCsv() As String
        Dim value As New Text.StringBuilder
        ' Columns follow CsvHeaders, and each variable value becomes its own trailing column,
        ' written as is without quoting.
        value.Append(RowNumber & ";" & Level & ";" & Name & ";" & Configuration & ";" & Quantity)
        For Each v In _variables
            value.Append(";")
            value.Append(v.Value)
        Next
        Return value.ToString
    End Function

    Public Function IsEqual(row2 As BomRow, rules As List(Of ComparisonRule)) As Boolean
        Dim isEqualBool As Boolean
        ' Stops at the first rule that fails; an empty rule list makes the rows equal.
        For Each rule In rules
            isEqualBool = rule.AreEqual(Me, row2)
            If Not isEqualBool Then
                Return isEqualBool
            End If
        Next
        Return True
    End Function

    Public Function GetReasons(row2 As BomRow, rules As List(Of ComparisonRule)) As String
        Dim reason As New Text.StringBuilder
        For Each rule In rules
            ' Unlike IsEqual, every rule is evaluated, giving one line per failing rule and an
            ' empty string when all rules pass.
            If rule.AreEqual(Me, row2) Then Continue For
            reason.AppendLine(rule.Description)
        Next

        Return reason.ToString
    End Function

    Private ReadOnly Property ITreeConvertableChildren As List(Of ITreeConvertable) Implements ITreeConvertable.Children
        Get
            ' A new list is built on each call because List(Of BomRow) cannot be cast to List(Of
            ' ITreeConvertable); adding to it does not change Children.
            Dim children As New List(Of ITreeConvertable)
            For Each row In Me.Children
                children.Add(row)
            Next
            Return children
        End Get
    End Property

    Public Property Level As Integer Implements ITreeConvertable.Level
        Get
            Return _level
        End Get
        Set(value As Integer)
            _level = value
        End Set
    End Property
End Class
