' Type-specific behaviour for variables: nested proxy classes for list, user, image, label, number
' sequence, color, command, date and format variables each wrap a VariableProxy and its type
' section. Every one of them returns an editor presenter, or Nothing, and some also supply their
' own value, default-value and change handling. The list proxy keeps column filters in step with
' other variables and reselects rows by a starts-with lookup. The image and label proxies build
' their value from a constant or the stored value plus a format. The format proxy resolves a
' format or a compiled custom expression, records the variables it depends on, and recomputes its
' value when the cache reports a change to one of them. The NotifyValueChanged overrides call the
' base first and then notify listeners or raise a property-change event.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library
Imports SolbeLia.ObveVik
Imports System.IO
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class VariableProxy


        Partial Public Class ListVariableTypeProxy
            Inherits TypedVariableTypeProxy(Of ListVariableTypeSection)


            ''' <summary>
            ''' Rebuilds _filters (column reference to required value) from the variables named by
            ''' the list filters, then drops a selection that the filtered items no longer contain.
            ''' The flag set around the loop makes a nested call return at once instead of
            ''' rebuilding twice.
            ''' </summary>
            Public Sub UpdateListFilter()
                If _isUpdatingListFilter Then
                    'Prevent reentrance as UpdateListFilter can come from different threads.
                    Return
                End If
                _isUpdatingListFilter = True
                Dim hasUpdate As Boolean = False
                Using New TraceCategory("Updating list filters")
                    ' Filters that are not fully defined are ignored, so their columns are neither
                    ' added to nor removed from _filters.
                    For Each listFilter In VariableType.ListFilters
                        If listFilter.IsFullyDefined Then

                            'given a list filter
                            Dim secondaryVariable = VariableSection.Root.FindChild(Of VariableSection)(listFilter.VariableRef)
                            ' The referenced section's proxy is looked up by section Id in the
                            ' shared ProxySource. A missing or disposed proxy leaves that column's
                            ' filter as it was.
                            Dim secondaryVariableProxy = Variable.ProxySource.Item(secondaryVariable.Id)
                            If secondaryVariableProxy Is Nothing OrElse secondaryVariableProxy.IsDisposed Then
                                Continue For
                            End If
                            Dim idVal = secondaryVariableProxy.Value
                            ' An empty value removes the column's filter rather than filtering on
                            ' an empty string. hasUpdate is set only when the map really changes,
                            ' so an unchanged value leads to no selection check below.
                            If String.IsNullOrEmpty(idVal) Then
                                If _filters.ContainsKey(listFilter.ColumnRef) Then
                                    _filters.Remove(listFilter.ColumnRef)
                                    hasUpdate = True
                                End If
                            ElseIf Not _filters.ContainsKey(listFilter.ColumnRef) OrElse _filters(listFilter.ColumnRef) <> idVal Then
                                _filters(listFilter.ColumnRef) = idVal
                                hasUpdate = True
                            End If


                        End If
                    Next

                    If hasUpdate Then

                        ' The selection is cleared only when it is non-empty, no longer among the
                        ' combo items and the edit mode is not Strict. In Strict mode a row that
                        ' is now outside the filter stays selected.
                        If _selectedRow IsNot Nothing AndAlso Not _selectedRow.IsEmpty AndAlso Not _comboItemsProvider.Contains(_selectedRow) AndAlso VariableType.EditMode <> ListEditMode.Strict Then
                            SelectedRow = Nothing
                        End If
                    End If

                End Using
                _isUpdatingListFilter = False
            End Sub

            ''' <summary>
            ''' Selects the row found by using the text as a starts-with filter and taking only the
            ''' first row from FetchRange(0, 1). For example, with the text "Ab" and rows "Abc" and
            ''' "Abd", whichever the provider returns first becomes the selection, and the columns
            ''' mapped to other variables are copied from it.
            ''' </summary>
            Public Sub SetValue(theValue As String)
                ' This leaves the starts-with filter on the query provider set to the given text
                ' after the call.
                _queryItemsProvider.StartsWithFilter = theValue

                Dim exactMatch As DataRow = _queryItemsProvider.FetchRange(0, 1).FirstOrDefault

                ' In Strict mode, text with no matching row is not kept as typed; the default text
                ' is written to the selections instead. Other modes leave everything unchanged
                ' when nothing matches.
                If VariableType.EditMode = ListEditMode.Strict Then
                    If exactMatch Is Nothing Then
                        WriteTextValueToSelections(DefaultValue)
                    Else
                        SelectedRow = exactMatch
                        UpdateReferencedVariablesBySelectedRow()
                    End If
                Else
                    If exactMatch IsNot Nothing Then
                        SelectedRow = exactMatch
                        UpdateReferencedVariablesBySelectedRow()
                    End If
                End If

            End Sub

            ''' <summary>
            ''' Runs the default through the same lookup as typed input, so a default is only
            ''' selected when a row starts with it. In Strict mode a default with no matching row is
            ''' written as plain text.
            ''' </summary>
            Private Sub DoDefaultValue()
                'Ignore DefaultValueType condition
                SetValue(DefaultValue)

            End Sub
            Public Overrides Sub ApplyDefaultValue()

                ' All three conditions must hold: a default value type exists, it asks to be
                ' applied when empty, and the current value is empty. ForceDefaultValue skips
                ' every check.
                If Variable.DefaultValueType IsNot Nothing AndAlso Variable.DefaultValueType.ApplyWhenEmpty AndAlso IsValueEmpty Then
                    DoDefaultValue()
                End If

            End Sub


            Public Overrides Sub ForceDefaultValue()
                DoDefaultValue()
            End Sub

            ''' <summary>
            ''' Listeners are called after the base notification, in the order they appear in
            ''' _listeners, each receiving this proxy.
            ''' </summary>
            Public Overrides Sub NotifyValueChanged()
                MyBase.NotifyValueChanged()
                For Each listener In _listeners
                    listener.OnValueChanged(Me)
                Next
            End Sub

            ''' <summary>
            ''' Adds a list filter refresh to the base handling. The returned change flag is the
            ''' base result alone; refreshing the filters does not alter it.
            ''' </summary>
            Public Overrides Function HandleCacheItemValueChanged(item As CacheItem) As Boolean
                Dim hasChange As Boolean = MyBase.HandleCacheItemValueChanged(item)

                'Check any change of the variable specified in the list filter
                For Each listFilter In VariableType.ListFilters
                    ' The changed cache item is matched by the primary target parameter path of
                    ' the filter's referenced variable. If several filters use that variable,
                    ' UpdateListFilter runs once for each of them.
                    If listFilter.IsFullyDefined AndAlso Variable.Definition.Root.FindChild(Of VariableSection)(listFilter.VariableRef).PrimaryTarget.ParameterPath = item.Id Then
                        'item use in the list filter is being changed
                        'update the list filter
                        UpdateListFilter()
                    End If
                Next

                Return hasChange
            End Function

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New ListPresenter2(documentManagerMode.Presenter, Variable, False)
            End Function

        End Class

        ''' <summary>
        ''' Proxy for user variables, which get no editor presenter; CreateEditorPresenter returns
        ''' Nothing.
        ''' </summary>
        Public Class UserVariableTypeProxy
            Inherits TypedVariableTypeProxy(Of UserVariableTypeSection)

            Friend Sub New(variable As VariableProxy, definition As UserVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return Nothing
            End Function

        End Class

        ''' <summary>
        ''' Proxy for image variables; its value can be turned into a file name through the
        ''' section's FileNameFormat.
        ''' </summary>
        Public Class ImageVariableTypeProxy
            Inherits TypedVariableTypeProxy(Of ImageVariableTypeSection)
            Friend Sub New(variable As VariableProxy, definition As ImageVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New ImageInputPresenter(documentManagerMode.Presenter, Variable, False)
            End Function

            ''' <summary>
            ''' Examines the definition settings and returns the variable value given the current definition settings.
            ''' If it is set to use a constant it will return that value
            ''' If it is set to use a parameter, it will return the value of that parameter
            ''' If a file name format is set, it will format the file name based on the value and return it
            ''' </summary>
            ''' <returns></returns>
            Public Overrides Function GetValue() As String
                ' Example: with FileNameFormat "img_{0}.png" and a stored value of "42", the
                ' result is "img_42.png". A format without "{0}" is returned word for word,
                ' whatever the value.
                Dim retVal As String
                Dim rawValue As String

                ' rawValue is only used when no file name format is set. Once a format exists, the
                ' constant and the stored value matter only through the "{0}" substitution.
                If Definition.UseConstantValue Then
                    rawValue = Definition.Value
                Else
                    rawValue = Variable.InternalGetValue
                End If

                If Not String.IsNullOrEmpty(Definition.FileNameFormat) Then
                    Dim format = Definition.FileNameFormat
                    If format.Contains("{0}") Then
                        ' The substitution always takes InternalGetValue, even when
                        ' UseConstantValue is set.
                        format = String.Format(format, Variable.InternalGetValue)
                    End If
                    retVal = format
                Else
                    retVal = rawValue
                End If


                Return retVal
            End Function
        End Class

        ''' <summary>
        ''' Proxy for label variables, which can show their value as a "[text](target)" hyperlink
        ''' that ParseUrl can split again.
        ''' </summary>
        Public Class LabelVariableTypeProxy
            Inherits TypedVariableTypeProxy(Of LabelVariableTypeSection)



            Friend Sub New(variable As VariableProxy, definition As LabelVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New LabelInputPresenter(documentManagerMode.Presenter, Variable, False)
            End Function

            ''' <summary>
            ''' Examines the definition settings and returns the variable value given the current definition settings.
            ''' If it is set to use a constant it will return that value
            ''' If it is set to use a parameter, it will return the value of that parameter
            ''' If it is a hyperlink, it will format the hyperlink based on the value and return the url
            ''' </summary>
            ''' <returns></returns>
            Public Overrides Function GetValue() As String

                Dim rawValue As String
                Dim retVal As String

                ' The visible text comes from the constant when UseConstantValue is set, otherwise
                ' from the stored value.
                If Definition.UseConstantValue Then
                    rawValue = Definition.Value
                Else
                    rawValue = Variable.InternalGetValue
                End If

                If Definition.ShowAsHyperlink Then
                    Dim format = Definition.HyperlinkFormat
                    If format.Contains("{0}") Then
                        ' The hyperlink target substitutes the stored value even when the visible
                        ' text comes from the constant.
                        format = String.Format(format, Variable.InternalGetValue)
                    End If
                    ' Example: with the stored value "7", text "Docs" and HyperlinkFormat
                    ' "ref-{0}", the result is "[Docs](ref-7)", which ParseUrl turns back into
                    ' ("Docs", "ref-7").
                    retVal = String.Format("[{0}]({1})", rawValue, format)
                Else
                    retVal = rawValue
                End If

                Return retVal
            End Function

            ''' <summary>
            ''' Shared by all label proxies and compiled on first use by ParseUrl.
            ''' </summary>
            Private Shared _hyperlinkRegex As Regex
            ''' <summary>
            ''' Extracts text and target from a "[text](target)" string and returns Nothing when the
            ''' pattern is absent. The match is not anchored, so text around the pair is ignored.
            ''' Both groups are greedy, so in a string with several bracket pairs the text group
            ''' stretches to the last "](" that still leaves a closing parenthesis.
            ''' </summary>
            Public Shared Function ParseUrl(rawValue As String) As Tuple(Of String, String)
                If _hyperlinkRegex Is Nothing Then
                    _hyperlinkRegex = New Regex("\[(?<text>.+)\]\((?<url>.+)\)", RegexOptions.Compiled)
                End If

                Dim match = _hyperlinkRegex.Match(rawValue)
                If match.Success Then

                    Dim text = match.Groups("text").Value
                    Dim url = match.Groups("url").Value
                    Return New Tuple(Of String, String)(text, url)
                End If
                Return Nothing
            End Function
        End Class
        ''' <summary>
        ''' Proxy for number sequence variables. Numbers come from the sequence type section, and
        ''' the class also serves as the default-value provider for sequences.
        ''' </summary>
        Public Class NumberSequenceVariableTypeProxy
            Inherits VariableProxy.VariableTypeProxy
            Implements INumberSequenceDefaultValueProvider

            Private _generator As NumberGenerator.NumberGeneratorBase

            Friend Sub New(variable As VariableProxy, definition As NumberSequenceVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            ''' <summary>
            ''' The section is read from the variable's definition on each access, not from the
            ''' constructor argument.
            ''' </summary>
            Public ReadOnly Property SequenceType As NumberSequenceVariableTypeSection
                Get
                    Return Variable.Definition.Type
                End Get
            End Property

            ''' <summary>
            ''' Writes the next number into the variable's value; GetNextNumber1 returns a number
            ''' without storing it.
            ''' </summary>
            Public Sub GetNextNumber()
                Variable.Value = SequenceType.GetNextNumber()
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New NumberSequencePresenter(documentManagerMode.Presenter, Variable, False)
            End Function

            ''' <summary>
            ''' Implements the provider interface under a different name, because the Sub
            ''' GetNextNumber above already takes that name.
            ''' </summary>
            Public Function GetNextNumber1() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
                Return SequenceType.GetNextNumber()
            End Function


            Public Overrides Sub ApplyDefaultValue()
                If Variable.DefaultValueType IsNot Nothing AndAlso Variable.DefaultValueType.ApplyWhenEmpty AndAlso IsValueEmpty Then
                    ' A function is passed instead of the value, so DefaultValue is computed only
                    ' when SetDefaultValue calls it.
                    Variable.SetDefaultValue(Function() Me.DefaultValue)
                End If
            End Sub

            ''' <summary>
            ''' Unlike ApplyDefaultValue, this ignores ApplyWhenEmpty and the current value, but it
            ''' still needs a default value type.
            ''' </summary>
            Public Overrides Sub ForceDefaultValue()
                If Variable.DefaultValueType IsNot Nothing Then
                    Variable.SetDefaultValue(Function() Me.DefaultValue)
                End If
            End Sub

            ''' <summary>
            ''' Exception type for number sequence errors, with the two usual constructors of
            ''' Exception.
            ''' </summary>
            Public Class NumberSequenceVariableException
                Inherits Exception
                Public Sub New(message As String)
                    MyBase.New(message)
                End Sub

                Public Sub New(message As String, innerException As Exception)
                    MyBase.New(message, innerException)
                End Sub

            End Class
        End Class

        ''' <summary>
        ''' Proxy for color variables, which get no editor presenter.
        ''' </summary>
        Public Class ColorVariableTypeProxy
            Inherits VariableProxy.VariableTypeProxy

            Friend Sub New(variable As VariableProxy, definition As ColorVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return Nothing
            End Function

        End Class

        ''' <summary>
        ''' Proxy for command variables, holding the activity that the command section names.
        ''' </summary>
        Public Class CommandVariableTypeProxy
            Inherits VariableProxy.VariableTypeProxy

            Private _activity As ActivitySection

            Public Sub New(variable As VariableProxy, definition As CommandVariableTypeSection)
                MyBase.New(variable, definition)
                ' The activity is captured once at construction, so Activity keeps returning that
                ' instance even if the section's Activity changes later.
                _activity = CommandType.Activity
            End Sub

            Public ReadOnly Property CommandType As CommandVariableTypeSection
                Get
                    Return Variable.Definition.Type
                End Get
            End Property

            Public ReadOnly Property Activity As ActivitySection
                Get
                    Return _activity
                End Get
            End Property

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New CommandVariableTypePresenter(documentManagerMode.Presenter, Variable, False)
            End Function
        End Class

        ''' <summary>
        ''' Proxy for date variables. The value is stored as a string in the date section's format,
        ''' and it is exposed both as that string and as a nullable DateTime.
        ''' </summary>
        Public Class DateVariableTypeProxy
            Inherits TypedVariableTypeProxy(Of DateVariableTypeSection)
            Implements IDateDefaultValueProvider

            Friend Sub New(variable As VariableProxy, definition As DateVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            Public Function GetDate(d As Date) As String Implements IDateDefaultValueProvider.GetDate
                Return DateType.GetDate(d)
            End Function

            Public Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
                Return DateType.GetTodayDate()
            End Function

            Public ReadOnly Property DateType As DateVariableTypeSection
                Get
                    Return Variable.Definition.Type
                End Get
            End Property

            ''' <summary>
            ''' A plain string comparison: the value counts as today only if it is exactly the text
            ''' GetTodayDate produces, so a value in another format never matches.
            ''' </summary>
            Public ReadOnly Property IsTodayDate As Boolean
                Get
                    Dim todaystring = DateType.GetTodayDate
                    Dim myvalue = Variable.Value
                    Return String.Equals(todaystring, myvalue, StringComparison.InvariantCulture)
                End Get
            End Property

            Public Property TypedValue As Nullable(Of DateTime)
                Get
                    ' Parsing uses the section's exact format with the invariant culture. An empty
                    ' value or one that does not parse gives Nothing, because the parse exception
                    ' is caught and discarded.
                    Dim result As Nullable(Of DateTime) = Nothing
                    Dim varValue = Variable.Value
                    If Not String.IsNullOrEmpty(varValue) Then
                        Try
                            result = DateTime.ParseExact(varValue, DateType.Format, CultureInfo.InvariantCulture)
                        Catch ex As Exception
                        End Try
                    End If
                    Return result
                End Get
                Set(value As DateTime?)
                    ' Clearing the date stores an empty string. Otherwise the date is formatted by
                    ' the section, so the getter can read it back with the same format.
                    If Not value.HasValue Then
                        Variable.Value = String.Empty
                    Else
                        Variable.Value = DateType.GetDate(value.Value)
                    End If
                    ' The notification goes through the variable, and its notification reaches
                    ' this proxy's override, which then raises TypedValue.
                    Variable.NotifyValueChanged()
                End Set
            End Property

            Public Overrides Sub NotifyValueChanged()
                MyBase.NotifyValueChanged()
                ' Bound views of TypedValue are told to re-read it after any value change,
                ' including changes written straight to the string value.
                OnPropertyChanged(New PropertyChangedEventArgs("TypedValue"))
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New DatePresenter(documentManagerMode.Presenter, Variable, False)
            End Function


        End Class

        Partial Public Class FormatVariableTypeProxy
            Inherits VariableTypeProxy
            ''' <summary>
            ''' Proxy for format variables, whose value is built from a format expression or a
            ''' compiled custom expression over other variables. Ids of the variables used by the
            ''' current format or expression are kept here; FormatVariablePaths holds their
            ''' parameter paths.
            ''' </summary>
            Private _formatVariables As List(Of String)

            Public ReadOnly Property FormatVariables As List(Of String)
                Get
                    Return _formatVariables
                End Get
            End Property

            ''' <summary>
            ''' Chooses how UpdateValue and GetPreview evaluate _currentFormat: by parts or through
            ''' _currentDelegate.
            ''' </summary>
            Private _expressionType As ExpressionType
            Private _formatVariablePaths As List(Of String)

            Public ReadOnly Property FormatVariablePaths As List(Of String)
                Get
                    Return _formatVariablePaths
                End Get
            End Property

            ''' <summary>
            ''' Parameter paths of the variables that supply the format text or the custom
            ''' expression text; a change to either triggers recomputation.
            ''' </summary>
            Private _currentFormatVariableFilterPath As String
            Private _currentCustomExpressionVariablePath As String
            Private _currentFormat As String
            ''' <summary>
            ''' Compiled custom expression that takes a dictionary of variable values; it is only
            ''' set when the expression type is CustomExpression.
            ''' </summary>
            Private _currentDelegate As System.Func(Of IDictionary, Object)

            Public ReadOnly Property CurrentFormat As String
                Get
                    Return _currentFormat
                End Get

            End Property

            Friend Sub New(variable As VariableProxy, definition As FormatVariableTypeSection)
                MyBase.New(variable, definition)
                ' Resolving the format here fills the dependency lists before the cache asks
                ' IsInterestedInValueChanges.
                UpdateFormat()
            End Sub

            Protected ReadOnly Property FormatVariableType As FormatVariableTypeSection
                Get
                    Return Variable.Definition.Type
                End Get
            End Property

            ''' <summary>
            ''' Resets the compiled delegate and re-resolves the source paths before choosing the
            ''' format, so nothing from the previous format survives.
            ''' </summary>
            Private Sub UpdateFormat()
                _currentDelegate = Nothing
                _currentFormatVariableFilterPath = GetVariablePath(FormatVariableType.FormatVariableRef)
                _currentCustomExpressionVariablePath = GetVariablePath(FormatVariableType.CustomExpressionVariableRef)
                DoUpdateFormat()
            End Sub


            ''' <summary>
            ''' Priority order: literal custom expression, then the custom expression read from a
            ''' variable, then literal format expression, then the format read from
            ''' FormatVariableRef. Every branch rebuilds the dependency lists for the chosen text.
            ''' </summary>
            Private Sub DoUpdateFormat()

                If Not String.IsNullOrWhiteSpace(FormatVariableType.CustomExpression) Then
                    _currentFormat = FormatVariableType.CustomExpression
                    _expressionType = ExpressionType.CustomExpression
                    ParseCustomExpressionVariables(_currentFormat)
                ElseIf Not String.IsNullOrWhiteSpace(FormatVariableType.CustomExpressionVariableRef) Then
                    _currentFormat = GetVariableValue(FormatVariableType.CustomExpressionVariableRef)
                    _expressionType = ExpressionType.CustomExpression
                    ParseCustomExpressionVariables(_currentFormat)
                ElseIf Not String.IsNullOrWhiteSpace(FormatVariableType.FormatExpression) Then
                    _currentFormat = FormatVariableType.FormatExpression
                    _expressionType = ExpressionType.FormatExpression
                    ParseFormatExpressionVariables(_currentFormat)
                Else
                    ' If FormatVariableRef is empty or unresolved, GetVariableValue gives an empty
                    ' string, and both dependency lists end up empty.
                    _currentFormat = GetVariableValue(FormatVariableType.FormatVariableRef)
                    ParseFormatExpressionVariables(_currentFormat)
                    _expressionType = ExpressionType.FormatExpression
                End If
            End Sub

            ''' <summary>
            ''' Returns the inclusive slice from si to ei, or an empty string when ei is at or
            ''' beyond the end. For example, "abcdef" with si 1 and ei 3 gives "bcd", and with ei 6
            ''' it gives "".
            ''' </summary>
            Private Function GetSubString(s As String, si As Integer, ei As Integer) As String
                If ei >= s.Length Then
                    Return String.Empty
                Else
                    Return s.Substring(si, (ei - si) + 1)
                End If
            End Function

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Return New FormatPresenter(documentManagerMode.Presenter, Variable, False)
            End Function


            ''' <summary>
            ''' Compares the path stored by UpdateFormat with the changed item's Id, which is a
            ''' parameter path.
            ''' </summary>
            Private Function IsFormatSourceVariable(id As String) As Boolean
                Return _currentFormatVariableFilterPath = id
            End Function

            Private Function IsCustomExpressionSourceVariable(id As String) As Boolean
                Return _currentCustomExpressionVariablePath = id
            End Function

            Protected ReadOnly Property VariableSection As VariableSection
                Get
                    Return Variable.Definition
                End Get
            End Property

            Protected ReadOnly Property VariableType As VariableTypeSection
                Get
                    Return Variable.Definition.Type
                End Get
            End Property

            ''' <summary>
            ''' Collects the Ids of variable parts in a format expression and then their parameter
            ''' paths. Variables without a path are kept in the Id list but left out of the path
            ''' list. Both lists are replaced even when the format is blank, so old dependencies are
            ''' dropped.
            ''' </summary>
            Protected Sub ParseFormatExpressionVariables(format As String)
                _formatVariables = New List(Of String)
                _formatVariablePaths = New List(Of String)

                If Not String.IsNullOrWhiteSpace(format) Then
                    Dim expression = VariableType.Variable.RootSection.CreateProfileExpressionService.ConvertToExpression(format)
                    For Each part In expression
                        Dim varPart = TryCast(part, VariableSectionPart)
                        If varPart IsNot Nothing Then
                            _formatVariables.Add(varPart.Id)
                        End If
                    Next
                    For Each varId In _formatVariables
                        Dim varPath = GetVariablePath(varId)
                        If Not String.IsNullOrWhiteSpace(varPath) Then
                            _formatVariablePaths.Add(varPath)
                        End If
                    Next
                End If
            End Sub


            ''' <summary>
            ''' Finds the variables a custom expression reads by doing a dry run. The compiled text
            ''' is _currentFormat, which the callers set to the same string just before.
            ''' </summary>
            Protected Sub ParseCustomExpressionVariables(format As String)
                _formatVariables = New List(Of String)
                _formatVariablePaths = New List(Of String)
                _currentDelegate = FormatVariableType.Compile(_currentFormat, True)
                Dim types = New Dictionary(Of String, VariableDataType)
                ' Builds a map from equation name to data type for the dummy dictionary; if two
                ' variables share an equation name, the first one found is kept.
                For Each var In VariableType.RootSection.Variables.AllVariables
                    If Not types.ContainsKey(var.EquationVariableName) Then
                        types.Add(var.EquationVariableName, var.DataType)
                    End If
                Next

                Dim dummy = New ExpressionDummyDictionary(types)
                ' The result of this run is discarded. It only serves to record, in the dummy
                ' dictionary, which keys the expression accesses.
                _currentDelegate.Invoke(dummy)
                For Each varName In dummy.AllAccessedKeys
                    ' Accessed names that match no variable are skipped.
                    Dim varSection = VariableSection.RootSection.Variables.FindVariableByEquationName(varName)
                    If varSection IsNot Nothing Then
                        Dim varId = varSection.Id
                        _formatVariables.Add(varId)
                        Dim varPath = GetVariablePath(varId)
                        If Not String.IsNullOrWhiteSpace(varPath) Then
                            _formatVariablePaths.Add(varPath)
                        End If
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Maps a variable reference to its primary target parameter path, which is the form in
            ''' which cache items identify a variable. An empty string means the reference was not
            ''' found.
            ''' </summary>
            Protected Function GetVariablePath(variableRef As String) As String
                Dim varSection = VariableSection.Root.FindChild(Of VariableSection)(variableRef)
                If varSection Is Nothing Then
                    Return String.Empty
                Else
                    Return varSection.PrimaryTarget.ParameterPath
                End If
            End Function

            ''' <summary>
            ''' Returns the part before "@" in the primary target path, and only when the path has
            ''' exactly one "@". For example, "Title@Doc" gives "Title", while "a@b@c" or a path
            ''' without "@" gives an empty string.
            ''' </summary>
            Protected Function GetPrimaryTargetCustomPropertyName(variableRef As String) As String
                Dim varSection = VariableSection.Root.FindChild(Of VariableSection)(variableRef)
                If varSection Is Nothing Then
                    Return String.Empty
                Else
                    Dim varPath = varSection.PrimaryTarget.ParameterPath
                    If String.IsNullOrWhiteSpace(varPath) Then
                        Return String.Empty
                    Else
                        Dim parts = varPath.Split("@"c)
                        If parts.Count <> 2 Then
                            Return String.Empty
                        Else
                            Return parts.First
                        End If
                    End If
                End If
            End Function

            ''' <summary>
            ''' Reads another variable's current value through the shared ProxySource. A missing
            ''' section or source gives an empty string, and a missing or disposed proxy gives
            ''' Nothing; the callers here treat both alike through IsNullOrEmpty checks.
            ''' </summary>
            Protected Function GetVariableValue(variableRef As String) As String
                Dim varSection = VariableSection.Root.FindChild(Of VariableSection)(variableRef)
                If varSection Is Nothing Then
                    Return String.Empty
                Else
                    If Variable.ProxySource Is Nothing Then
                        Return String.Empty
                    Else
                        Dim varProxy = Variable.ProxySource.Item(varSection.Id)
                        If varProxy Is Nothing OrElse varProxy.IsDisposed Then
                            Return Nothing
                        Else
                            Return varProxy.Value
                        End If
                    End If
                End If
            End Function

            ''' <summary>
            ''' Membership is checked against parameter paths, not variable Ids, to match CacheItem
            ''' Ids.
            ''' </summary>
            Protected Function IsFormatVariable(id As String) As Boolean
                Return FormatVariablePaths.Contains(id)
            End Function
            ''' <summary>
            ''' Recomputes this variable's value from the current format and stores it. The format
            ''' is re-resolved first, so a changed format source takes effect on the same call.
            ''' </summary>
            Private Sub UpdateValue()
                UpdateFormat()
                If _expressionType = ExpressionType.FormatExpression Then
                    Dim expression = VariableType.Variable.RootSection.CreateProfileExpressionService.ConvertToExpression(_currentFormat)
                    Dim values = New List(Of ExpressionValue)
                    Dim previous As ExpressionValue = Nothing
                    For Each p In expression
                        Dim val = GetExpressionValue(p, previous, Function(varRef) As String
                                                                      Dim varValue As String = Nothing
                                                                      ' With the "ValueSource" target, a variable becomes
                                                                      ' a $PRP:"name" reference to its custom property
                                                                      ' name instead of its value, and it is emitted only
                                                                      ' when that variable currently has a value.
                                                                      If FormatVariableType.FormatTarget = "ValueSource" Then
                                                                          Dim customPropName = GetPrimaryTargetCustomPropertyName(varRef)
                                                                          Dim complexValue As String = String.Format("$PRP:""{0}""", customPropName)
                                                                          If Not String.IsNullOrEmpty(GetVariableValue(varRef)) Then
                                                                              varValue = complexValue
                                                                          End If
                                                                      Else
                                                                          varValue = GetVariableValue(varRef)
                                                                      End If
                                                                      Return varValue
                                                                  End Function)
                        ' Skipped parts do not become the previous value, so a separator is
                        ' compared with the last part that was kept.
                        If val IsNot Nothing Then
                            values.Add(val)
                            If previous IsNot Nothing Then
                                previous.NextValue = val
                            End If
                            val.PreviousValue = previous
                            previous = val
                        End If
                    Next

                    ' Example: the parts [A]["-"][B]["-"] with A = "X" and B empty give "X" and
                    ' "-", drop B, drop the second "-" because the previous kept value is a
                    ' separator, then remove the trailing "-", so the result is "X". A leading
                    ' separator is always dropped, because there is no previous value.
                    If values.Count > 0 AndAlso values.Last.IsSeparator Then
                        values.Remove(values.Last)
                    End If
                    Dim sb = New Text.StringBuilder
                    For Each val As ExpressionValue In values
                        sb.Append(val.EvaluatedValue)
                    Next
                    ' An empty result is not written, so the variable keeps its previous value
                    ' when every part evaluates to nothing.
                    If sb.Length > 0 Then
                        Dim valString As String = sb.ToString
                        Variable.Value = valString
                        Variable.NotifyValueChanged()
                        NotifyValueChanged()
                    End If
                Else
                    ' The custom expression reads variable values from the proxy source used as a
                    ' dictionary. For a multi-selection variable, the first selection of the
                    ' selected item proxy's mode is used instead.
                    Dim params As IDictionary = TryCast(Variable.ProxySource, IDictionary)
                    If TypeOf (Variable) Is MultiSelectionVariableProxy Then
                        Dim mss = TryCast(Variable.ProxySource, SelectedItemProxy)
                        If mss IsNot Nothing Then
                            params = mss.Mode.Selections.FirstOrDefault
                        End If
                    End If
                    ' With no dictionary available the value stays unchanged and no notification
                    ' is raised.
                    If params IsNot Nothing Then
                        Dim val = _currentDelegate.Invoke(params)
                        If val Is Nothing Then
                            Variable.Value = String.Empty
                        Else
                            Variable.Value = val.ToString
                        End If

                        Variable.NotifyValueChanged()
                        NotifyValueChanged()
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Turns one expression part into a value, or Nothing when it contributes nothing:
            ''' empty text, a blank variable value, or a separator that does not follow a kept
            ''' non-separator value.
            ''' </summary>
            Private Function GetExpressionValue(part As ExpressionPart, previous As ExpressionValue, getVarValue As Func(Of String, String)) As ExpressionValue
                Dim result As ExpressionValue = Nothing
                If TypeOf part Is SolbeLia.Library.TextPart Then
                    Dim theText As String = DirectCast(part, SolbeLia.Library.TextPart).Text
                    If Not String.IsNullOrEmpty(theText) Then
                        result = New ExpressionValue
                        result.Part = part
                        result.EvaluatedValue = theText
                    End If
                ElseIf TypeOf part Is VariableSectionPart Then
                    Dim varVal As String = String.Empty
                    Dim theId = DirectCast(part, VariableSectionPart).Id
                    varVal = getVarValue.Invoke(theId)
                    If Not String.IsNullOrWhiteSpace(varVal) Then
                        result = New ExpressionValue
                        result.Part = part
                        result.EvaluatedValue = varVal

                    End If
                ElseIf TypeOf part Is SolbeLia.Library.SeparatorPart Then
                    Dim theSeparator = DirectCast(part, SolbeLia.Library.SeparatorPart).Separator
                    If Not String.IsNullOrEmpty(theSeparator) Then
                        If previous IsNot Nothing AndAlso Not previous.IsSeparator Then
                            result = New ExpressionValue
                            result.Part = part
                            result.EvaluatedValue = theSeparator
                        End If
                    End If
                End If

                Return result
            End Function

            ''' <summary>
            ''' Builds the same text as UpdateValue but returns it without storing or notifying. In
            ''' the format branch, variables are resolved through GetVariableValue exactly as in
            ''' UpdateValue.
            ''' </summary>
            Public Function GetPreview(previewVals As Dictionary(Of String, String)) As String
                UpdateFormat()
                If _expressionType = ExpressionType.FormatExpression Then
                    Dim expression = VariableType.Variable.RootSection.CreateProfileExpressionService.ConvertToExpression(_currentFormat)
                    Dim values = New List(Of ExpressionValue)
                    Dim previous As ExpressionValue = Nothing
                    For Each p In expression
                        Dim val = GetExpressionValue(p, previous, Function(varRef) As String
                                                                      Dim varValue As String = Nothing
                                                                      If FormatVariableType.FormatTarget = "ValueSource" Then
                                                                          Dim customPropName = GetPrimaryTargetCustomPropertyName(varRef)
                                                                          Dim complexValue As String = String.Format("$PRP:""{0}""", customPropName)
                                                                          If Not String.IsNullOrEmpty(GetVariableValue(varRef)) Then
                                                                              varValue = complexValue
                                                                          End If
                                                                      Else
                                                                          varValue = GetVariableValue(varRef)
                                                                      End If
                                                                      Return varValue
                                                                  End Function)
                        If val IsNot Nothing Then
                            values.Add(val)
                            If previous IsNot Nothing Then
                                previous.NextValue = val
                            End If
                            val.PreviousValue = previous
                            previous = val
                        End If
                    Next

                    If values.Count > 0 AndAlso values.Last.IsSeparator Then
                        values.Remove(values.Last)
                    End If
                    Dim sb = New Text.StringBuilder
                    For Each val As ExpressionValue In values
                        sb.Append(val.EvaluatedValue)
                    Next
                    Return sb.ToString
                Else
                    ' Unlike UpdateValue, the custom expression here is only evaluated against the
                    ' first selection of a multi-selection variable; any other variable previews
                    ' as an empty string.
                    Dim params As IDictionary = Nothing
                    If TypeOf (Variable) Is MultiSelectionVariableProxy Then
                        Dim mss = TryCast(Variable.ProxySource, SelectedItemProxy)
                        If mss IsNot Nothing Then
                            params = mss.Mode.Selections.FirstOrDefault
                        End If
                    End If
                    If params IsNot Nothing Then
                        Dim val = _currentDelegate.Invoke(params)
                        If val Is Nothing Then
                            Return String.Empty
                        Else
                            Return val.ToString
                        End If

                    End If
                    Return String.Empty
                End If


            End Function
            ''' <summary>
            ''' Recomputes the value when the changed item supplies the format text, the custom
            ''' expression text, or a variable the format uses. The returned flag is the base result
            ''' alone.
            ''' </summary>
            Public Overrides Function HandleCacheItemValueChanged(item As CacheItem) As Boolean
                Dim hasChange As Boolean = MyBase.HandleCacheItemValueChanged(item)
                If IsFormatSourceVariable(item.Id) Or IsCustomExpressionSourceVariable(item.Id) Or IsFormatVariable(item.Id) Then
                    UpdateValue()
                End If
                Return hasChange
            End Function

            ''' <summary>
            ''' Only the paths collected from the current format count here; the paths of the format
            ''' source and custom expression source are not included.
            ''' </summary>
            Public Overrides Function IsInterestedInValueChanges(cacheItem As CacheItem) As Boolean
                'Interests in any changes to the format variables
                Return IsFormatVariable(cacheItem.Id)
            End Function

            ''' <summary>
            ''' Reports a default value unconditionally, since the computed value serves as the
            ''' default.
            ''' </summary>
            Public Overrides ReadOnly Property OverrideHasDefaultValue As Boolean
                Get
                    Return True
                End Get
            End Property

            ''' <summary>
            ''' The default is simply the computed value, so applying it recomputes from the current
            ''' variables.
            ''' </summary>
            Public Overrides Sub ApplyDefaultValue()
                UpdateValue()
            End Sub

        End Class

    End Class

End Namespace
