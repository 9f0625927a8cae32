' Gives a variable its value by looking up a key in a table described by an assignment definition.
' The key comes from the compiled expression evaluated against the item, or from the base proxy's
' value when there is no expression. The most recent key and its result are remembered, so
' repeated reads with an unchanged key skip the query. A non-null initial value takes precedence
' over the lookup.
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Library.Diagnostics

Namespace SolbeLia.ObveVik
Public Class LookupVariableProxy
    Inherits AssignmentVariableProxy

    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomrow As BomRow, initialValue As String)
        MyBase.New(item, definition, bomrow, initialValue)

        ' The expression is compiled once, here, and reused for every read.
        CompileExpression()
    End Sub

    Private Sub CompileExpression()
        If Not String.IsNullOrEmpty(AssignmentDefinition.Expression) Then
            _delegate = AssignmentDefinition.Compile(False)
        End If
    End Sub

    Dim _previousKey As String
    Dim _previousValue As String

    ''' <summary>
    ''' Returns an empty string when the lookup table, key column or value column is missing.
    ''' </summary>
    Private Function LookupValue() As String
        If AssignmentDefinition.LookupTable Is Nothing Then Return String.Empty
        If AssignmentDefinition.KeyColumn Is Nothing Then Return String.Empty
        If AssignmentDefinition.ValueColumn Is Nothing Then Return String.Empty

        Dim key As String

        If _delegate Is Nothing Then
            key = MyBase.Value
        Else
            key = CStr(_delegate.Invoke(Item))
        End If


        ' Only the last pair is kept. Reading keys "A", "A", "B", "A" runs three queries, since
        ' the return to "A" misses. Keys are compared with ordinal, case-sensitive equality.
        If _previousKey IsNot Nothing AndAlso _
            _previousKey.Equals(key) Then

            Return _previousValue
        Else
            _previousKey = key
            _previousValue = DoLookup(key)
            Return _previousValue
        End If
    End Function

    ''' <summary>
    ''' Compiles the lookup query on each call and times the query.
    ''' </summary>
    Private Function DoLookup(key As String) As String
        Using New TimeMeasure("Performing lookup query")
            Return AssignmentDefinition.CompileLookup().Invoke(key)
        End Using
    End Function

    ''' <summary>
    ''' InitialValue, when set, is returned without any lookup.
    ''' </summary>
    Public Overrides Property Value() As String
        Get
            If InitialValue IsNot Nothing Then
                Return InitialValue
            Else
                Using New TimeMeasure("Performing lookup")
                    Return LookupValue()
                End Using
            End If
        End Get
        Set(value As String)

        End Set
    End Property
End Class
End Namespace
