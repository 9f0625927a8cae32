Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy

        ''' <summary>
        ''' The value read or written through the given value source, as the workflow activities ask
        ''' for it; Nothing uses the variable's own value source. The variable's source is left as it
        ''' was.
        ''' </summary>
        Public Property Value(source As VariableValueSource?) As String
            Get
                If Not source.HasValue Then Return Me.Value
                Dim previous = _valueSource
                _valueSource = source.Value
                Try
                    Return Me.Value
                Finally
                    _valueSource = previous
                End Try
            End Get
            Set(newValue As String)
                If Not source.HasValue Then
                    Me.Value = newValue
                    Return
                End If
                Dim previous = _valueSource
                _valueSource = source.Value
                Try
                    Me.Value = newValue
                Finally
                    _valueSource = previous
                End Try
            End Set
        End Property

    End Class

End Namespace
