' Runs a vault search whose conditions arrive as rows of string cells, and returns the hits as
' rows of strings. Execute builds the operator phrase map, logs in, parses the rows into a tree of
' AND/OR operators and conditions, copies matching command arguments onto a Search2, and runs it.
' The map must exist before parsing, because condition rows look their operator up in it.
' Indentation carries the structure: a row's leading blank cells give its depth, and it attaches
' to the operator last recorded one level up.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Threading

Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

Imports EPDM.Interop.epdm
Imports System.Reflection

Public Class PdmSearchCommandImplementation
    Inherits PdmVaultCommandImplementation(Of PdmSearchCommand)

    ''' <summary>
    ''' Maps upper-case phrases such as TEXT CONTAINS to PDM operators; it is rebuilt on every
    ''' Execute.
    ''' </summary>
    Private _pdmSearchOperatorMap As Dictionary(Of String, EdmVarOp)

    Public Sub New(info As PdmSearchCommand)
        MyBase.New(info)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        MyBase.Execute(token)
        CreateOperatorMap()
        Me.Vault.LoginAuto()

        Dim parent As PdmSearchBooleanOperator = Me.GetSearchDefinitions()

        Dim flag As Boolean = Me.Command.ResultListMode = ListMode.FullData
        Dim s As New Search2(Me.Vault)
        SetTokens(s)
        s.Variables = parent
        Dim searchResults = s.Execute()
        Dim rowList As New List(Of String())
        ' In FullData mode the first row holds the result property names as a header.
        If flag Then
            rowList.Add(SearchResult.ResultPropertyNames.ToArray())
        End If

        For Each result As SearchResult In searchResults
            Dim columnList As New List(Of String)
            ' Only properties marked SearchResultPropertyAttribute become cells, in reflection
            ' order, so the header lines up only if ResultPropertyNames uses that order. A Nothing
            ' value becomes an empty string.
            For Each p As PropertyInfo In result.GetType().GetProperties()
                If p.GetCustomAttribute(Of SearchResultPropertyAttribute) IsNot Nothing Then
                    Dim value As String = Convert.ToString(p.GetValue(result), Globalization.CultureInfo.InvariantCulture)
                    columnList.Add(value)
                End If
            Next
            rowList.Add(columnList.ToArray())
        Next
        Me.Command.SearchResults = rowList
    End Sub

    ''' <summary>
    ''' Copies each command property marked CommandArgumentAttribute onto the Search2 property with
    ''' exactly the same name. This happens only when that target carries SearchTokenAttribute and
    ''' the command value is not Nothing, so unset arguments leave the search's own defaults.
    ''' </summary>
    Private Sub SetTokens(s As Search2)
        Dim searchProperties = s.GetType().GetProperties()
        For Each info In Me.Command.GetType().GetProperties()
            For Each attribute In info.GetCustomAttributes(True)
                Dim x = TryCast(attribute, CommandArgumentAttribute)
                If x IsNot Nothing Then
                    For Each p In searchProperties
                        If String.Equals(p.Name, info.Name) Then
                            For Each sa In p.GetCustomAttributes(True)
                                Dim a = TryCast(sa, SearchTokenAttribute)
                                If a IsNot Nothing AndAlso info.GetValue(Me.Command) IsNot Nothing Then
                                    p.SetValue(s, info.GetValue(Me.Command))
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Counts leading blank or whitespace cells. For example, {"", "", "AND"} has depth 2, and an
    ''' all-blank row gets its full length.
    ''' </summary>
    Private Function GetLineDepth(line As String()) As Integer
        Dim result As Integer = 0
        For Each variable As String In line
            If Not String.IsNullOrWhiteSpace(variable) Then
                Exit For
            End If
            result += 1
        Next
        Return result
    End Function

    ''' <summary>
    ''' Operator rows take precedence: a row is read as a condition only if no cell is AND or OR.
    ''' Rows that are neither yield Nothing and are skipped by the caller.
    ''' </summary>
    Private Function GetSearchDefinition(line As String()) As PdmSearchDefiniton
        Dim definition As PdmSearchDefiniton = Me.GetLineOperator(line)
        If (definition Is Nothing) Then
            definition = Me.GetVariableDefinition(line)
        End If
        If (definition IsNot Nothing) Then
            definition.Line = line
            definition.Depth = Me.GetLineDepth(line)
        End If
        Return definition
    End Function

    Private Function GetSearchDefinitions() As PdmSearchBooleanOperator
        ' With no Variables there is no tree, and Execute assigns Nothing to the search's
        ' Variables.
        If Me.Command.Variables Is Nothing Then
            Return Nothing
        End If

        ' The root is an implicit AND at depth -1, so depth-0 rows attach directly to it.
        Dim root As New PdmSearchBooleanOperator() With {.Type = PdmSearchBooleanOperatorType.And,
                                                        .Depth = -1}
        root.Depth = -1
        Dim parents As New Dictionary(Of Integer, PdmSearchBooleanOperator)
        Dim parent As PdmSearchBooleanOperator = root

        ' Before each row, the current parent is stored as the latest operator at its depth.
        ' An operator read on one row is therefore available to rows one cell deeper. For
        ' example, {"OR"} followed by {"", "Name", "Contain", "x"} puts the condition under
        ' that OR.
        For Each d As String() In Me.Command.Variables
            'd = variable line definition

            If (parents.ContainsKey(parent.Depth)) Then
                parents(parent.Depth) = parent
            Else
                parents.Add(parent.Depth, parent)
            End If
            Dim definition As PdmSearchDefiniton = Me.GetSearchDefinition(d)
            If (definition Is Nothing) Then
                Continue For
            End If

            If TypeOf definition Is PdmSearchBooleanOperatorVariable Then
                ' A condition must be one cell deeper than an operator already recorded, or at
                ' depth 0 under the root; any other depth has no entry in parents and the lookup
                ' throws. For example, {"Name", "Contain", "x"} at depth 0 goes under the root
                ' AND.
                parents(definition.Depth - 1).Variables.Add(DirectCast(definition, PdmSearchBooleanOperatorVariable))
            ElseIf TypeOf definition Is PdmSearchBooleanOperator Then
                Dim logicOperator As PdmSearchBooleanOperator = DirectCast(definition, PdmSearchBooleanOperator)
                ' Whatever its depth relative to the current parent, the operator is attached to
                ' the one recorded a level above it. It then becomes the current parent, so later
                ' rows one cell deeper land under it.
                If (definition.Depth > parent.Depth) Then
                    parents(definition.Depth - 1).ChildOperators.Add(logicOperator)
                    parent = logicOperator
                ElseIf (definition.Depth = parent.Depth) Then
                    parents(definition.Depth - 1).ChildOperators.Add(logicOperator)
                    parent = logicOperator
                ElseIf (definition.Depth < parent.Depth) Then
                    parents(definition.Depth - 1).ChildOperators.Add(logicOperator)
                    parent = logicOperator
                End If
            End If
        Next
        Return root
    End Function

    ''' <summary>
    ''' Keys are upper case because lookups upper-case the cell first. Text, number and date
    ''' comparisons each map to their own operator values.
    ''' </summary>
    Private Sub CreateOperatorMap()
        _pdmSearchOperatorMap = New Dictionary(Of String, EdmVarOp)

        With _pdmSearchOperatorMap
            .Add("TEXT EQUAL TO", EdmVarOp.EdmVarOp_Equal)
            .Add("TEXT NOT EQUAL TO", EdmVarOp.EdmVarOp_NotEqual)
            .Add("TEXT LESS THAN", EdmVarOp.EdmVarOp_Less)
            .Add("TEXT BIGGER THAN", EdmVarOp.EdmVarOp_Greater)
            .Add("TEXT LESS THAN OR EQUAL", EdmVarOp.EdmVarOp_LessEqual)
            .Add("TEXT BIGGER THAN OR EQUAL", EdmVarOp.EdmVarOp_GreaterEqual)
            .Add("TEXT CONTAINS", EdmVarOp.EdmVarOp_Contain)
            .Add("TEXT DOES NOT CONTAIN", EdmVarOp.EdmVarOp_NotContain)

            .Add("NUMBER EQUAL TO", EdmVarOp.EdmVarOp_NumEqual)
            .Add("NUMBER NOT EQUAL TO", EdmVarOp.EdmVarOp_NumNotEqual)
            .Add("NUMBER LESS THAN", EdmVarOp.EdmVarOp_NumLess)
            .Add("NUMBER BIGGER THAN", EdmVarOp.EdmVarOp_NumGreater)
            .Add("NUMBER LESS THAN OR EQUAL", EdmVarOp.EdmVarOp_NumLessEqual)
            .Add("NUMBER BIGGER THAN OR EQUAL", EdmVarOp.EdmVarOp_NumGreaterEqual)

            .Add("DATE EQUAL TO", EdmVarOp.EdmVarOp_DateEqual)
            .Add("DATE NOT EQUAL TO", EdmVarOp.EdmVarOp_DateNotEqual)
            .Add("DATE LESS THAN", EdmVarOp.EdmVarOp_DateLess)
            .Add("DATE BIGGER THAN", EdmVarOp.EdmVarOp_DateGreater)
            .Add("DATE LESS THAN OR EQUAL", EdmVarOp.EdmVarOp_DateLessEqual)
            .Add("DATE BIGGER THAN OR EQUAL", EdmVarOp.EdmVarOp_DateGreaterEqual)

        End With

    End Sub

    ''' <summary>
    ''' Reads cells starting at the first non-blank one, in the order name, comparison, value;
    ''' blanks after the name still count as positions and later cells are ignored. For example,
    ''' {"", "Name", "", "x"} gives name Name, the default Equal and value x.
    ''' </summary>
    Private Function GetVariableDefinition(line As String()) As PdmSearchBooleanOperatorVariable
        Dim name As String = String.Empty
        Dim value As String = String.Empty
        Dim variableOperator As EdmVarOp = EdmVarOp.EdmVarOp_Equal

        Dim index As Integer = -1

        Dim prefixText As String = "EdmVarOp_"
        For i As Integer = 0 To line.Length - 1
            Dim td As String = line(i)

            If (index = -1 AndAlso Not String.IsNullOrWhiteSpace(td)) Then
                index = 0
            End If
            If (index = 0) Then
                name = td
            ElseIf (index = 1) Then
                Dim comparisonType As String = td
                If Not String.IsNullOrWhiteSpace(comparisonType) Then
                    ' A mapped phrase is tried first. Otherwise the cell is read
                    ' case-insensitively as an EdmVarOp member name, with or without the EdmVarOp_
                    ' prefix, so Contain and edmvarop_contain both give EdmVarOp_Contain; anything
                    ' else throws.
                    If Me._pdmSearchOperatorMap.ContainsKey(comparisonType.ToUpperInvariant()) Then
                        variableOperator = Me._pdmSearchOperatorMap(comparisonType.ToUpperInvariant())
                    Else
                        If (Not comparisonType.ToUpperInvariant().StartsWith(prefixText.ToUpperInvariant())) Then
                            comparisonType = String.Concat(prefixText, comparisonType)
                        End If

                        If Not [Enum].TryParse(comparisonType, True, variableOperator) Then
                            Throw New ArgumentException(String.Format("Unknown comparison type '{0}'.", td))
                        End If
                    End If
                End If
            ElseIf (index = 2) Then
                value = td
            End If
            If (index <> -1) Then
                index += 1
            End If
        Next

        If Not String.IsNullOrEmpty(name) Then
            Return New PdmSearchBooleanOperatorVariable() With {
                                                               .Name = name,
                                                               .Value = value,
                                                              .ComparisonType = variableOperator
                                                        }
        End If

        Return Nothing ' validation: no variable name, no variable
    End Function

    ''' <summary>
    ''' Any cell, not only the first, equal to AND or OR ignoring case makes the row an operator,
    ''' and the first match wins. AND is compared with the invariant culture and OR with the current
    ''' culture.
    ''' </summary>
    Private Function GetLineOperator(line As String()) As PdmSearchBooleanOperator

        Dim logicOperator As PdmSearchBooleanOperator = Nothing

        For Each s As String In line
            If String.Equals(s, "AND", StringComparison.InvariantCultureIgnoreCase) Then
                logicOperator = New PdmSearchBooleanOperator() With {.Type = PdmSearchBooleanOperatorType.And}
                Exit For
            ElseIf String.Equals(s, "OR", StringComparison.CurrentCultureIgnoreCase) Then
                logicOperator = New PdmSearchBooleanOperator() With {.Type = PdmSearchBooleanOperatorType.Or}
                Exit For
            End If
        Next

        Return logicOperator
    End Function
End Class
