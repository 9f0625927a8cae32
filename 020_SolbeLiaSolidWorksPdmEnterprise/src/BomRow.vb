' Represents one bill-of-materials row: file identity, quantity, configuration, tree level, a list
' of named variables and child rows that form a tree. Variables are appended through AddVariable
' and looked up by name, ignoring case. DisplayName builds its text from a semicolon-separated
' setting of variable names and the @QUANTITY token. Rows can be written as text or CSV, or
' compared with another row through a list of ComparisonRule objects. Children are exposed again
' as ITreeConvertable so the tree can be converted.
Imports System.Text
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Public Class BomRow
    Implements ITreeConvertable
    Implements IEpdmBomRow

    Public Property FileId As Integer Implements IEpdmBomRow.FileId
    Public Property FilePath As String Implements IEpdmBomRow.FilePath
    ''' <summary>Gets or sets the source type.</summary>
    ''' <value>The type of the source.</value>
    Public Property SourceType As BomRowSourceType = BomRowSourceType.Unknown
    Public Property Name As String Implements IEpdmBomRow.Name
    Public Property Quantity As Double Implements IEpdmBomRow.Quantity
    Public Property Configuration As String Implements IEpdmBomRow.Configuration
    Public Property RowNumber As Integer Implements IEpdmBomRow.RowNumber
    Public Property StateName As String Implements IEpdmBomRow.StateName
    Public Property PartNumber As String Implements IEpdmBomRow.PartNumber
    Public Property ItemNumber As String

    Private _level As Integer

    Public Property Level As Integer Implements IEpdmBomRow.Level
        Get
            Return _level
        End Get
        Set(value As Integer)
            _level = value
        End Set
    End Property

    ''' <summary>
    ''' Duplicate names are not rejected: a second variable with the same name is appended, and
    ''' Variable and DisplayName only ever find the first one added.
    ''' </summary>
    Public Sub AddVariable(name As String, value As Object) Implements IEpdmBomRow.AddVariable
        Dim item As New BomRowVariable
        item.Name = name
        item.Value = value
        _variables.Add(item)
    End Sub

    Private _variables As New List(Of BomRowVariable)

    Public ReadOnly Property Variable(name As String) As IEpdmBomRowVariable Implements IEpdmBomRow.Variable
        Get
            ' Returns Nothing when no variable has a matching name.
            Return _variables.Where(Function(v) String.Equals(v.Name, name, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property Variables As IEnumerable(Of IEpdmBomRowVariable) Implements IEpdmBomRow.Variables
        Get
            ' Returns an array copy, so callers cannot add to or remove from the internal list
            ' through this property.
            Return _variables.ToArray
        End Get
    End Property

    Public Property RawValues As New Dictionary(Of String, Object)

    Public ReadOnly Property Children As New List(Of BomRow)

    Public Property Status As RowStatus = RowStatus.Ok

    Public Property DisplayName As String
        Get
            ' An unset or empty setting returns an empty string without parsing anything.
            If String.IsNullOrEmpty(_displayName) Then Return String.Empty
            Return ParseDisplayName(_variables, _displayName)
        End Get
        Set(value As String)
            _displayName = value
        End Set
    End Property
    Private _displayName As String

    Private Function ParseDisplayName(rowVariables As IEnumerable(Of BomRowVariable), setting As String) As String
        Dim result As String

        result = String.Empty
        ' Tokens are compared exactly as written apart from case, so spaces around a semicolon
        ' stop a match. For example, "Description;@QUANTITY" with Description = "Bolt" and
        ' Quantity 4 gives "Bolt 4".
        Dim parts As String() = setting.Split(";"c)
        For Each part In parts
            Dim value As String
            value = String.Empty

            Select Case part.ToUpper
                Case "@QUANTITY"
                    ' CStr formats the Double using the current culture.
                    value = CStr(Quantity)
                Case Else
                    Dim rowVariable As BomRowVariable = rowVariables.Where(Function(v) String.Equals(v.Name, part, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
                    If rowVariable IsNot Nothing Then
                        value = CStr(rowVariable.Value)
                    End If
            End Select

            ' An unmatched token still adds a space, and Trim only removes spaces at the ends, so
            ' "A;Missing;B" leaves a double space between the values of A and B.
            result = result & value & " "
        Next
        result = result.Trim
        Return result
    End Function


    Public Overrides Function ToString() As String
        Dim result As New System.Text.StringBuilder

        ' The status prefix appears only for rows that are not Ok.
        If Status <> RowStatus.Ok Then
            result.Append(Status.ToString & " ")
        End If

        result.Append(RowNumber & " - " & Level & " - " & Name & "(" & Configuration & "," & Quantity & "):")
        ' Only variable values are written, in insertion order, without their names.
        For Each v In _variables
            result.Append(" ")
            result.Append(v.Value)
        Next
        Return result.ToString
    End Function

    Public Shared ReadOnly Property CsvHeaders As String
        Get
            Return "RowNumber;Level;Name;Configuration;Quantity;VariableValues"
        End Get
    End Property

    Public Function ToCsv() As String
        Dim result As New System.Text.StringBuilder

        ' Each variable value gets its own column after Quantity, so the column count varies from
        ' row to row with the number of variables.
        result.Append(RowNumber & ";" & Level & ";" & Name & ";" & Configuration & ";" & Quantity)
        For Each v In _variables
            result.Append(";")
            result.Append(v.Value)
        Next
        Return result.ToString
    End Function

    Public Function IsEqual(row2 As BomRow, rules As List(Of ComparisonRule)) As Boolean
        ' Stops at the first failing rule; an empty rule list counts as equal.
        For Each rule In rules
            Dim result As Boolean = rule.AreEqual(Me, row2)
            If Not result Then Return result
        Next
        Return True
    End Function

    Public Function GetReasons(row2 As BomRow, rules As List(Of ComparisonRule)) As String
        Dim result As New System.Text.StringBuilder
        ' Unlike IsEqual, this checks every rule and puts each failing description on its own
        ' line; it returns an empty string when every rule passes.
        For Each rule In rules
            If Not rule.AreEqual(Me, row2) Then
                result.AppendLine(rule.Description)
            End If
        Next
        Return result.ToString
    End Function

    ReadOnly Property Children1 As List(Of ITreeConvertable) Implements ITreeConvertable.Children
        Get
            ' Builds a new list on each call, so changes to the returned list never reach
            ' Children.
            Dim result As New List(Of ITreeConvertable)
            For Each d In Children
                result.Add(d)
            Next
            Return result
        End Get
    End Property

End Class
