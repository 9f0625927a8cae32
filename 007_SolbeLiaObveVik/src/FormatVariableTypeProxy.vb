' Computes a variable's value from a format expression. The expression text is the type's fixed
' FormatExpression or, when that is blank, the current value of the variable named by
' FormatVariableRef. UpdateFormat re-reads and re-parses the format at construction and before
' every evaluation. UpdateValue and GetPreview run the same pipeline: each part becomes an
' ExpressionValue chained to the last kept one, empty values and unneeded separators are dropped,
' and the rest is concatenated. UpdateValue stores the result and raises notifications, while
' GetPreview only returns it.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    Public Class FormatVariableTypeProxy
        Inherits ExpressionBaseVariableTypeProxy

        ''' <summary>
        ''' Parameter path of the variable named by FormatVariableRef; a change to that variable can
        ''' replace the format text itself.
        ''' </summary>
        Private _currentFormatVariableFilterPath As String
        Private _currentFormat As String


        ''' <summary>
        ''' Returns the current format expression value
        ''' Either Variable.Definition.Type.FormatExpression or the value of the Variable.Definition.Type.FormatVariableRef Variable
        ''' </summary>
        Public ReadOnly Property CurrentFormat As String
            Get
                Return _currentFormat
            End Get
        End Property

        Friend Sub New(variable As VariableProxy)
            MyBase.New(variable)
            ' Runs after the base constructor so Variable is set, which fills CurrentFormat and
            ' the format variable lists before any change event arrives.
            UpdateFormat()
        End Sub
        Protected ReadOnly Property FormatVariableType As FormatVariableTypeSection
            Get
                ' A direct cast, so a definition whose Type is not a FormatVariableTypeSection
                ' throws InvalidCastException here, including during construction.
                Return CType(Variable.Definition.Type, FormatVariableTypeSection)
            End Get
        End Property

        Private Sub UpdateFormat()
            _currentFormatVariableFilterPath = GetVariablePath(FormatVariableType.FormatVariableRef)
            _currentFormat = GetFormatValue()
            ParseFormatVariables(_currentFormat)
        End Sub

        Private Function GetFormatValue() As String
            If Not String.IsNullOrWhiteSpace(FormatVariableType.FormatExpression) Then
                Return FormatVariableType.FormatExpression
            Else
                Return GetVariableValue(FormatVariableType.FormatVariableRef)
            End If
        End Function

        Private Function GetSubString(s As String, si As Integer, ei As Integer) As String
            ' The end index is inclusive: for "abcde", si 1 and ei 3 give "bcd", while any ei at
            ' or past the length gives String.Empty.
            If ei >= s.Length Then
                Return String.Empty
            Else
                Return s.Substring(si, ei - si + 1)
            End If
        End Function

        Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
            Return New FormatPresenter(documentManagerMode.Presenter, Variable)
        End Function

        Private Function IsFormatSourceVariable(id As String) As Boolean
            Return _currentFormatVariableFilterPath = id
        End Function

        Private Sub UpdateValue()
            ' Refreshing first means a new value of the format source variable is used for this
            ' evaluation.
            UpdateFormat()

            Dim engine = VariableType.Variable.RootSection.CreateProfileExpressionService()
            Dim format = engine.ConvertToExpression(_currentFormat)

            Dim expressionParts = New List(Of ExpressionValue)
            Dim previousExpressionValue As ExpressionValue = Nothing
            For Each part In format
                Dim currentValue = GetExpressionValue(part, previousExpressionValue,
                    Function(varRef)
                        Dim result As String = Nothing
                        ' With "ValueSource" the output holds a $PRP:"name" reference to the
                        ' referenced variable's primary target property instead of its value, and
                        ' only when that variable has a non-empty value.
                        If FormatVariableType.FormatTarget = "ValueSource" Then
                            Dim propName = GetPrimaryTargetCustomPropertyName(varRef)
                            Dim propExpression = String.Format("$PRP:""{0}""", propName)
                            Dim varValue = GetVariableValue(varRef)
                            If Not String.IsNullOrEmpty(varValue) Then
                                result = propExpression
                            End If
                        Else
                            result = GetVariableValue(varRef)
                        End If
                        Return result
                    End Function)
                ' Dropped parts are not chained, so previousExpressionValue always points at the
                ' last kept value. Example: "A", blank x, ", ", y = "B" gives "A, B", while blank
                ' x, ", ", y = "B" gives "B" because the separator has nothing kept before it.
                If Not currentValue Is Nothing Then
                    expressionParts.Add(currentValue)
                    If Not previousExpressionValue Is Nothing Then
                        previousExpressionValue.NextValue = currentValue
                    End If
                    currentValue.PreviousValue = previousExpressionValue
                    previousExpressionValue = currentValue
                End If
            Next

            ' A separator with nothing after it can still be kept, so one trailing separator is
            ' trimmed; two in a row cannot occur because of the separator check in
            ' GetExpressionValue.
            If expressionParts.Count > 0 AndAlso expressionParts.Last.IsSeparator Then
                expressionParts.Remove(expressionParts.Last)
            End If

            Dim evalString = New System.Text.StringBuilder()
            For Each partValue In expressionParts
                evalString.Append(partValue.EvaluatedValue)
            Next

            ' An empty result leaves the existing value untouched and raises no notification.
            If evalString.Length > 0 Then
                Dim value = evalString.ToString
                Variable.Value = value
                Variable.NotifyValueChanged()
                NotifyValueChanged()
            End If
        End Sub

        ''' <summary>
        ''' Node of a doubly linked chain over the kept parts of one evaluation.
        ''' </summary>
        Private Class ExpressionValue

            Public Property Part As ExpressionPart
            Public Property EvaluatedValue As String
            Public Property IsEnabled As Boolean = True
            Public Property NextValue As ExpressionValue
            Public Property PreviousValue As ExpressionValue

            Public ReadOnly Property IsSeparator As Boolean
                Get
                    If Part Is Nothing Then Return False
                    Return TypeOf Part Is SeparatorPart
                End Get
            End Property

            Public Sub DisableEmptyValuesToRight()
                ' Starts at this node and marks each non-separator to the right as enabled only if
                ' its text is not blank; separators keep their flag.
                Dim nextVal = Me

                While Not nextVal Is Nothing
                    If Not nextVal.IsSeparator Then
                        nextVal.IsEnabled = Not String.IsNullOrWhiteSpace(nextVal.EvaluatedValue)
                    End If
                    nextVal = nextVal.NextValue
                End While
            End Sub

            Public Sub DisableDuplicateSeparatorsToRight()
                ' From a separator, disables the run of enabled separators that directly follows
                ' it, stopping at the first enabled non-separator.
                If Not IsSeparator Then Exit Sub

                Dim nextVal = NextValue

                While Not nextVal Is Nothing
                    If nextVal.IsEnabled Then
                        If Not nextVal.IsSeparator Then Exit Sub
                        nextVal.IsEnabled = False
                    End If
                    nextVal = nextVal.NextValue
                End While
            End Sub

            Public Function HasValuesToRight() As Boolean
                Dim nextVal = NextValue

                While Not nextVal Is Nothing
                    If Not TypeOf nextVal.Part Is SeparatorPart AndAlso
                        Not String.IsNullOrWhiteSpace(nextVal.EvaluatedValue) Then
                        Return True
                    End If
                    nextVal = nextVal.NextValue
                End While

                Return False
            End Function

            Public Function HasValueToLeft() As Boolean
                Dim prevVal = PreviousValue

                While Not prevVal Is Nothing
                    If Not TypeOf prevVal.Part Is SeparatorPart AndAlso
                        Not String.IsNullOrWhiteSpace(prevVal.EvaluatedValue) Then
                        Return True
                    End If
                    prevVal = prevVal.PreviousValue
                End While

                Return False
            End Function
        End Class
        Private Function GetExpressionValue(part As ExpressionPart, previous As ExpressionValue, getVarValue As Func(Of String, String)) As ExpressionValue
            ' Keeps text parts when they are not empty and variable parts when their value is not
            ' blank. Separators are kept only right after a kept non-separator; any other part
            ' returns Nothing and is dropped.
            Dim result As ExpressionValue = Nothing

            If TypeOf part Is TextPart Then
                Dim value = DirectCast(part, TextPart).Text
                If Not String.IsNullOrEmpty(value) Then
                    result = New ExpressionValue
                    result.Part = part
                    result.EvaluatedValue = value
                End If
            ElseIf TypeOf part Is VariableSectionPart Then
                Dim value = String.Empty
                Dim sectionPart = DirectCast(part, VariableSectionPart)
                Dim variableSectionId = sectionPart.Id

                value = getVarValue(variableSectionId)

                If Not String.IsNullOrWhiteSpace(value) Then
                    result = New ExpressionValue
                    result.Part = part
                    result.EvaluatedValue = value
                End If
            ElseIf TypeOf part Is SeparatorPart Then
                Dim separatorItem = DirectCast(part, SeparatorPart)
                Dim separator = separatorItem.Separator
                If Not String.IsNullOrEmpty(separator) AndAlso
                        Not previous Is Nothing AndAlso
                        Not previous.IsSeparator Then
                    result = New ExpressionValue
                    result.Part = part
                    result.EvaluatedValue = separator
                End If
            End If

            Return result
        End Function
        Public Function GetPreview(previewVals As Dictionary(Of String, String)) As String
            UpdateFormat()
            Dim engine = VariableType.Variable.RootSection.CreateProfileExpressionService()
            Dim format = engine.ConvertToExpression(_currentFormat)

            Dim expressionParts = New List(Of ExpressionValue)
            Dim previousExpressionValue As ExpressionValue = Nothing
            For Each part In format
                ' A preview value overrides the stored value for the same id, and FormatTarget is
                ' not consulted here, so a preview shows raw values.
                Dim currentValue = GetExpressionValue(part, previousExpressionValue, Function(varRef) If(previewVals.ContainsKey(varRef), previewVals(varRef), GetVariableValue(varRef)))
                If Not currentValue Is Nothing Then
                    expressionParts.Add(currentValue)
                    If Not previousExpressionValue Is Nothing Then
                        previousExpressionValue.NextValue = currentValue
                    End If
                    currentValue.PreviousValue = previousExpressionValue
                    previousExpressionValue = currentValue
                End If
            Next

            If expressionParts.Count > 0 AndAlso expressionParts.Last.IsSeparator Then
                expressionParts.Remove(expressionParts.Last)
            End If

            Dim evalString = New System.Text.StringBuilder()
            For Each partValue In expressionParts
                evalString.Append(partValue.EvaluatedValue)
            Next
            Return evalString.ToString()
        End Function
        Public Overrides Function HandleCacheItemValueChanged(item As CacheItem) As Boolean
            Dim res As Boolean = MyBase.HandleCacheItemValueChanged(item)

            ' A change to the format source or to any variable used in the format forces a full
            ' recomputation.
            If IsFormatSourceVariable(item.Id) Or IsFormatVariable(item.Id) Then
                UpdateValue()
            End If
            Return res
        End Function

        Public Overrides Function IsInterestedInValueChanges(cacheItem As CacheItem) As Boolean
            ' Only the parsed format variable paths are declared; the format source path is not
            ' included.
            Return IsFormatVariable(cacheItem.Id)
        End Function

        Public Overrides ReadOnly Property OverrideHasDefaultValue As Boolean
            Get
                ' The default is always computed from the format, and ApplyDefaultValue performs
                ' that computation.
                Return True
            End Get
        End Property

        Public Overrides Sub ApplyDefaultValue()
            UpdateValue()
        End Sub
    End Class
End Namespace
