Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy

        Private _expressionDefaultValue As Func(Of String)
        Private ReadOnly _extraValidationErrors As New List(Of Object)

        ''' <summary>
        ''' The value of the variable: the one value its read targets agree on, empty when they hold
        ''' different values. Setting it writes to every write target and notifies the variable's
        ''' listeners.
        ''' </summary>
        Public Overridable Property Value As String Implements IVariable.Value
            Get
                Return InternalGetValue()
            End Get
            Set(value As String)
                InternalSetValue(value)
            End Set
        End Property

        Friend Function InternalGetValue() As String
            If _expressionDefaultValue IsNot Nothing Then Return _expressionDefaultValue()
            Dim values = Me.Values.ToList()
            If values.Count = 1 Then Return values(0)
            Return String.Empty
        End Function

        Protected Sub InternalSetValue(value As String)
            _expressionDefaultValue = Nothing
            Dim targets = If(WriteValueTo, Enumerable.Empty(Of VariableTargetSection)())
            For Each target In targets
                Me(target) = value
            Next
            NotifyValueChanged()
        End Sub

        ''' <summary>
        ''' The value as the read targets hold it, for the proxies that override Value.
        ''' </summary>
        Protected Function GetValue() As String
            Return InternalGetValue()
        End Function

        Protected Sub SetValue(value As String)
            InternalSetValue(value)
        End Sub

        ''' <summary>
        ''' The expression of the value (the text before expressions are evaluated).
        ''' </summary>
        Public ReadOnly Property Expression As String Implements IVariable.Expression
            Get
                Dim expressions = Me.Expressions.ToList()
                If expressions.Count = 1 Then Return expressions(0)
                Return Value
            End Get
        End Property

        ''' <summary>
        ''' The values the read target holds, unevaluated.
        ''' </summary>
        Public ReadOnly Property VariableSourceExpressions(variableTarget As VariableTargetSection) As IEnumerable(Of String)
            Get
                Return VariableSourceValues(variableTarget)
            End Get
        End Property

        ''' <summary>
        ''' The value the model (not the configuration) holds for the primary target.
        ''' </summary>
        Public ReadOnly Property ModelValue As String
            Get
                Dim target = Definition.PrimaryTarget
                If target Is Nothing Then Return Value
                Return ModelCaches.GetValue(target)
            End Get
        End Property

        ''' <summary>
        ''' The value at one target, by the name the type proxies use.
        ''' </summary>
        Public Property Item(variableTarget As VariableTargetSection) As String
            Get
                Return VariableTargetValue(variableTarget)
            End Get
            Set(value As String)
                VariableTargetValue(variableTarget) = value
                NotifyValueChanged()
            End Set
        End Property

        ''' <summary>
        ''' Proposes a default that the caches put into the value when the variable is applied; the
        ''' function is read only then. Nothing drops a proposed default.
        ''' </summary>
        Friend Sub SetDefaultValue(getDefaultValue As Func(Of String))
            GetFlag(Function(caches, target)
                        If getDefaultValue IsNot Nothing Then
                            caches.SetDefaultValue(target, getDefaultValue)
                        Else
                            For Each cacheItem As CacheItem In caches.GetItems(target)
                                cacheItem.ApplyDefaultValue = Nothing
                            Next
                        End If
                        Return False
                    End Function)
        End Sub

        ''' <summary>
        ''' Makes the variable show the value of a document expression, worked out again on every
        ''' read, until a value is set.
        ''' </summary>
        Friend Sub SetExpressionDefaultValue(getValue As Func(Of String))
            _expressionDefaultValue = getValue
            NotifyValueChanged()
        End Sub

        Public Sub AddValidationError(validationError As Object)
            _extraValidationErrors.Add(validationError)
            OnPropertyChanged(New PropertyChangedEventArgs("ValidationResults"))
        End Sub

        Public Sub ClearValidationErrors()
            _extraValidationErrors.Clear()
            OnPropertyChanged(New PropertyChangedEventArgs("ValidationResults"))
        End Sub

        ''' <summary>
        ''' Tells the views, the variable type and the selection that the value changed.
        ''' </summary>
        Public Overridable Sub NotifyValueChanged()
            If _notifyingValueChanges Then Return
            _notifyingValueChanges = True
            Try
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Value)))
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(HasChanges)))
                VariableType?.NotifyValueChanged()
                ProxySource?.NotifyVariableChanged(Id)
            Finally
                _notifyingValueChanges = False
            End Try
        End Sub

        Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

    End Class

End Namespace
