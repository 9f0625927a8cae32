' Supplies a variable proxy whose value is read from a lookup table by key. When the assignment
' has an expression, the key is computed from the item by a compiled delegate; otherwise the
' proxy's own base value serves as the key. The last key and its result are remembered, so
' repeated reads with an unchanged key skip the query. A non-null initial value bypasses the
' lookup entirely, and writes through Value are discarded.
Imports SolbeLia.Library.Diagnostics

Namespace SolbeLia.ObveVik
 
    Partial Public Class LookupVariableProxy
        Inherits AssignmentVariableProxy

        Friend Sub New(item As Item, definition As AssignVariableValueSection, bomrow As BomRow, initialValue As String)
            MyBase.New(item, definition, bomrow, initialValue)
            Me.CompileExpression()
        End Sub

        Private Sub CompileExpression()
            ' With no expression the delegate stays Nothing, which LookupValue treats as a
            ' user-keyed lookup.
            If Not String.IsNullOrEmpty(Me.AssignmentDefinition.Expression) Then
                Me._delegate = Me.AssignmentDefinition.Compile(False)
            End If
        End Sub

        Private Function LookupValue() As String
            ' A missing table, key column or value column yields an empty string without running
            ' any query.
            If Me.AssignmentDefinition.LookupTable Is Nothing Then
                Return String.Empty
            End If
            If Me.AssignmentDefinition.KeyColumn Is Nothing Then
                Return String.Empty
            End If
            If Me.AssignmentDefinition.ValueColumn Is Nothing Then
                Return String.Empty
            End If

            Dim key As String
            If Me._delegate Is Nothing Then
                'This variable proxy represents a user-keyed lookup
                key = MyBase.Value
            Else
                'This variable proxy represents a property value-keyed lookup
                key = CStr(Me._delegate.Invoke(Me.Item))
            End If

            ' Memoizes a single key. Reading key "A" twice runs the query once, and switching to
            ' "B" replaces the cached pair. A Nothing key never matches, so it queries every time.
            If Not Me._previousKey Is Nothing AndAlso Me._previousKey.Equals(key) Then
                Return Me._previousValue
            Else
                Me._previousKey = key
                Me._previousValue = Me.DoLookup(key)
                Return Me._previousValue
            End If
        End Function


        Private Function DoLookup(key As String) As String
            Using New TimeMeasure("Performing lookup query")
                ' The lookup delegate is compiled on every query and then invoked with the key.
                Return Me.AssignmentDefinition.CompileLookup().Invoke(key)
            End Using
        End Function

        Public Overrides Property Value As String
            Get
                If Not Me.InitialValue Is Nothing Then
                    Return Me.InitialValue
                Else
                    Using New TimeMeasure("Performing lookup")
                        Return Me.LookupValue()
                    End Using
                End If
            End Get
            Set(value As String)
            End Set
        End Property


    End Class

End Namespace
