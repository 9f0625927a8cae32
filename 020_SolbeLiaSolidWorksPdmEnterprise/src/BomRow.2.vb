' Holds one bill-of-materials row: its identity fields, a list of named variables, child rows and
' a status. DisplayName is rebuilt on every read from a semicolon-separated template, resolved
' against the row's variables and Quantity. ToString and ToCsv write out the same core fields,
' followed by the variable values in the order they were added. IsEqual and GetReasons run the
' same list of ComparisonRule objects. IsEqual stops at the first rule that fails, while
' GetReasons collects the description of every failing rule.
Imports System.Text
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Public Class BomRow
	Implements ITreeConvertable
	Implements IEpdmBomRow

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
	Private _level As Integer
	Public Property Level As Integer Implements IEpdmBomRow.Level
		Get
			Return _level
		End Get
		Set(value As Integer)
			_level = value
		End Set
	End Property
	Public Sub AddVariable(name As String, value As Object) Implements IEpdmBomRow.AddVariable
		Dim variable As New BomRowVariable
		variable.Name = name
		variable.Value = value
		_variables.Add(variable)
	End Sub
	Public ReadOnly Property Variable(name As String) As IEpdmBomRowVariable Implements IEpdmBomRow.Variable
		Get
			' The match ignores case under the invariant culture. AddVariable does not reject
			' duplicate names, so the first variable added under a name wins. The result is
			' Nothing when no variable matches.
			Return _variables.Where(Function(v) String.Equals(v.Name, name, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
		End Get
	End Property
	Private _variables As List(Of BomRowVariable) = New List(Of BomRowVariable)
	Public ReadOnly Property Variables As IEnumerable(Of IEpdmBomRowVariable) Implements IEpdmBomRow.Variables
		Get
			' ToArray hands back a copy, so callers cannot add to or remove from the internal list
			' through this property.
			Return _variables.ToArray
		End Get
	End Property

	Public Property RawValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

	Private _children As List(Of BomRow) = New List(Of BomRow)
	''' <summary>
	''' This returns the live list, so rows are attached to the tree by adding to it directly.
	''' </summary>
	Public ReadOnly Property Children As List(Of BomRow)
		Get
			Return _children
		End Get
	End Property
	Private _rowStatus As RowStatus = RowStatus.Ok
	Public Property Status As RowStatus Implements IEpdmBomRow.Status
		Get
			Return _rowStatus
		End Get
		Set(value As RowStatus)
			_rowStatus = value
		End Set
	End Property

	Private _displayName As String
	Public Property DisplayName As String
		Get
			' A null or empty template returns an empty string without being parsed.
			If String.IsNullOrEmpty(_displayName) Then
				Return String.Empty
			Else
				Return ParseDisplayName(_variables, _displayName)
			End If
		End Get
		Set(display As String)
			_displayName = display
		End Set
	End Property
	Private Function ParseDisplayName(rowVariables As IEnumerable(Of BomRowVariable), setting As String) As String
		Dim displayName As String = String.Empty
		' The setting is defined as
		' @QUANTITY;VARNAME1;VARNAME2;...;VARNAMEn;
		Dim bits As String() = setting.Split(";"c)
		For Each item In bits

			' Set default value
			Dim value As String = String.Empty

			' Alter if need be
			Select Case item.ToUpper
				' The piece is upper-cased before the match, so "@quantity" also matches. CStr
				' formats the number using the current culture.
				Case "@QUANTITY"
					value = CStr(Quantity)
				Case Else
					Dim variable = rowVariables.Where(Function(v) String.Equals(v.Name, item, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
					If variable IsNot Nothing Then
						value = CStr(variable.Value)
					End If
			End Select

			' Append value to display name
			displayName = displayName & value & " "
		Next
		Return displayName.Trim
	End Function

	''' <summary>
	''' Non verbose export
	''' </summary>
	Public Overrides Function ToString() As String
		Dim sb As StringBuilder = New StringBuilder
		' A status prefix appears only for rows that are not Ok.
		If Status <> RowStatus.Ok Then
			sb.Append(Status.ToString() & " ")
		End If
		sb.Append(CStr(RowNumber) & " - " & CStr(Level) & " - " & Name & "(" & Configuration & "," & CStr(Quantity) & "):")
		For Each rowVariable As BomRowVariable In _variables
			sb.Append(" ")
			sb.Append(rowVariable.Value)
		Next
		Return sb.ToString
	End Function
	Public Shared ReadOnly Property CsvHeaders As String
		Get
			Return "RowNumber;Level;Name;Configuration;Quantity;VariableValues"
		End Get
	End Property
	Public Function ToCsv() As String
		Dim sb As StringBuilder = New StringBuilder
		' Each variable adds one more field, so the number of fields after Quantity equals the
		' variable count, and all of them sit under the single VariableValues header.
		sb.Append(CStr(RowNumber) & ";" & CStr(Level) & ";" & Name & ";" & Configuration & ";" & CStr(Quantity))
		For Each rowVariable As BomRowVariable In _variables
			sb.Append(";")
			sb.Append(rowVariable.Value)
		Next
		Return sb.ToString
	End Function
	Private ReadOnly Property ITreeConvertable_Children As List(Of ITreeConvertable) Implements ITreeConvertable.Children
		Get
			' A new list is built on every read. Changes made to it do not reach _children.
			Dim rows As New List(Of ITreeConvertable)
			For Each child As BomRow In Children
				rows.Add(child)
			Next
			Return rows
		End Get
	End Property
	''' <summary>
	''' Compare two rows based on a set of rules
	''' </summary>
	''' <param name="row2">Row to compare</param>
	''' <param name="rules">List of rules</param>
	''' <returns>True = Equal</returns>
	Public Function IsEqual(row2 As BomRow, rules As List(Of ComparisonRule)) As Boolean
		' The loop returns False at the first rule that fails. An empty rule list counts as equal.
		For Each rule In rules
			Dim result As Boolean = rule.AreEqual(Me, row2)
			If result = False Then Return False
		Next
		Return True
	End Function
	''' <summary>
	''' Every rule is evaluated here, with one line for each failure. The result is empty exactly
	''' when IsEqual would return True.
	''' </summary>
	Public Function GetReasons(row2 As BomRow, rules As List(Of ComparisonRule)) As String
		Dim sb As New StringBuilder
		For Each rule In rules
			Dim result As Boolean = rule.AreEqual(Me, row2)
			If result = False Then
				sb.AppendLine(rule.Description)
			End If
		Next
		Return sb.ToString
	End Function
End Class
