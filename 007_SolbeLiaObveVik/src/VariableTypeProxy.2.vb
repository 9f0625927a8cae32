' Concrete type proxies for variables, each built on a VariableProxy passed to the base
' constructor, with most returning the editor presenter for their type. The toggle and date
' proxies translate between the variable's string Value and a typed view. The toggle maps a
' nullable Boolean onto the definition's TrueValue and FalseValue strings, and the date proxy
' parses and formats with the definition's format. The list proxy builds three item providers that
' share one filter dictionary. It keeps a selected row whose columns are written into the
' variable's primary and secondary targets, and it recomputes filters when the variables they
' refer to change. The list and number-sequence proxies override the base default-value logic to
' decide when and how a default is written.
Imports System.ComponentModel
Imports SolbeLia.ObveVik.RawVariableValueDic
Imports SolbeLia.Library
Imports SolbeLia.Library.Xml
Imports SolbeLia.ObveVik.Settings.Lists

Namespace SolbeLia.ObveVik

Public Class TextVariableTypeProxy
    Inherits VariableTypeProxy

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)
    End Sub

    ''' <summary>
    ''' Text variables need no typed conversion, so editing goes straight through a
    ''' TextInputPresenter bound to the same variable.
    ''' </summary>
    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New TextInputPresenter(documentManagerMode.Presenter, Variable)
    End Function

End Class

Public Class SelectorVariableTypeProxy
    Inherits VariableTypeProxy

    ''' <summary>
    ''' Stays Nothing unless the primary target is a custom-property target, and the preview methods
    ''' check it before use.
    ''' </summary>
    Private _previewVariableType As CustomPropertyVariableTargetSection

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)

        ' TryCast yields Nothing for any other target kind, so no preview target is created and
        ' GetPreviewValue returns a placeholder instead.
        Dim primaryTarget As CustomPropertyVariableTargetSection = TryCast(variable.Definition.PrimaryTarget, CustomPropertyVariableTargetSection)
        If primaryTarget IsNot Nothing Then
            Dim previewValueTarget As New VariableTargetSection
            _previewVariableType = New CustomPropertyVariableTargetSection

            ' The preview property is the primary property name plus a suffix, so a primary
            ' property "Material" gives "Material_PREVIEW". It reads from the same value source as
            ' the primary target.
            _previewVariableType.PropertyName = String.Format("{0}_PREVIEW", primaryTarget.PropertyName)
            _previewVariableType.ValueSource = primaryTarget.ValueSource

        End If
    End Sub

    Public Property RawData() As String
        Set(value As String)

        End Set
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Reads through the variable's indexer keyed by target section. Without a preview target it
    ''' returns fixed placeholder text rather than an empty string.
    ''' </summary>
    Public Function GetPreviewValue() As String
        If _previewVariableType Is Nothing Then
            Return "NO PREVIEW"
        End If
        Return Me.Variable(_previewVariableType)
    End Function

    ''' <summary>
    ''' Writes are silently ignored when no preview target exists, so callers need not check first.
    ''' </summary>
    Public Sub UpdatePreviewValue(value As String)
        If _previewVariableType Is Nothing Then
            Return
        End If
        Me.Variable(_previewVariableType) = value
    End Sub

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New SelectorPresenter(documentManagerMode.Presenter, Variable)
    End Function

End Class

Public Class ToggleVariableTypeProxy
    Inherits VariableTypeProxy

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)

    End Sub

    ''' <summary>
    ''' The cast assumes the definition's type is a toggle section, which holds when this proxy is
    ''' created for toggle variables.
    ''' </summary>
    Public ReadOnly Property ToggleType() As ToggleVariableTypeSection
        Get
            Return DirectCast(Me.Variable.Definition.Type, ToggleVariableTypeSection)
        End Get
    End Property

    Public Overrides ReadOnly Property CanBeDeleted As Boolean
        ' Toggle variable only as a Delete action if false toggle value is empty, if no value is defined for false toggle it wouldn't be possible for remove the variable from the interface.
        Get
            Return Not (String.IsNullOrEmpty(ToggleType.FalseValue))
        End Get
    End Property

    ''' <summary>
    ''' A three-state value stored as one of three strings: Nothing stores an empty string, True
    ''' stores TrueValue and False stores FalseValue. The getter reverses this mapping.
    ''' </summary>
    Public Property TypedValue() As Boolean?
        Set(value As Boolean?)
            If value Is Nothing Then
                Me.Variable.Value = String.Empty
            ElseIf value Then
                Me.Variable.Value = ToggleType.TrueValue
            Else
                Me.Variable.Value = ToggleType.FalseValue
            End If
        End Set
        Get
            Dim variableValue As String = Me.Variable.Value
            ' An empty value is read in two ways. With more than one entry in Values, it is a
            ' mixed selection shown as Nothing. With a single value, it reads as False only when
            ' FalseValue is itself empty, because empty is then how false is stored.
            If String.IsNullOrEmpty(variableValue) Then
                If Me.Variable.Values.Count > 1 Then
                    'Multi-select
                    Return Nothing
                Else
                    ' CWV-2610: Change behavior for toggle when variable value is empty, only set to False when toggle not allow to make that value blank
                    If String.IsNullOrEmpty(ToggleType.FalseValue) Then
                        Return False
                    Else
                        Return Nothing
                    End If
                End If
            ElseIf variableValue.ToUpper = ToggleType.TrueValue.ToUpper Then
                Return True
            ElseIf variableValue.ToUpper = ToggleType.FalseValue.ToUpper Then
                Return False
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Also raises the change for TypedValue, so bindings to the Boolean view refresh whenever the
    ''' underlying string changes.
    ''' </summary>
    Public Overrides Sub NotifyValueChanged()
        MyBase.NotifyValueChanged()
        OnPropertyChanged(New PropertyChangedEventArgs("TypedValue"))
    End Sub

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New TogglePresenter(documentManagerMode.Presenter, Variable)
    End Function
End Class

''' <summary>
''' List-backed variable whose value comes from a selected data row; the list definition drives item
''' providers, sorting, distinct columns and filters.
''' </summary>
Public Class ListVariableTypeProxy
    Inherits VariableTypeProxy

    ''' <summary>
    ''' Receives OnValueChanged in registration order from NotifyValueChanged.
    ''' </summary>
    Private _listeners As New List(Of IListProxyListener)

    ''' <summary>
    ''' Adding the same listener twice has no effect, so each listener is notified at most once per
    ''' change.
    ''' </summary>
    Public Sub AddListener(listener As IListProxyListener)
        If Not _listeners.Contains(listener) Then
            _listeners.Add(listener)
        End If
    End Sub

    Public Sub RemoveListener(listener As IListProxyListener)
        If _listeners.Contains(listener) Then
            _listeners.Remove(listener)
        End If
    End Sub

    Private _displayColumnRef As String
    Public ReadOnly Property DisplayColumnRef As String
        Get
            Return _displayColumnRef
        End Get
    End Property

    Private _searchItemsProvider As ListItemsProvider
    Public ReadOnly Property SearchItemsProvider As ListItemsProvider
        Get
            Return _searchItemsProvider
        End Get
    End Property

    Private _comboItemsProvider As ListItemsProvider
    Public ReadOnly Property ComboItemsProvider As ListItemsProvider
        Get
            Return _comboItemsProvider
        End Get
    End Property

    Private _queryItemsProvider As ListItemsProvider
    Public ReadOnly Property QueryItemsProvider As ListItemsProvider
        Get
            Return _queryItemsProvider
        End Get
    End Property

    Public Sub New(variable As VariableProxy)
        MyBase.new(variable)
        ' CreateList runs here so that the providers exist before any filter, selection or
        ' default-value call uses them.
        CreateList()
    End Sub

    Private ReadOnly Property VariableSection As VariableSection
        Get
            Return Me.Variable.Definition
        End Get
    End Property

    Private ReadOnly Property VariableType As ListVariableTypeSection
        Get
            Return DirectCast(Me.Variable.Definition.Type, ListVariableTypeSection)
        End Get
    End Property

    Protected Sub CreateList()
        ' Without a definition no providers are created, and the three provider properties return
        ' Nothing.
        If Me.VariableSection Is Nothing Then
            Return
        End If


        ' All three providers get the same filter callback. One _filters dictionary therefore
        ' drives combo, search and query results, and GetListFilter hands out that same dictionary
        ' object each time.
        _comboItemsProvider = ListItemsProvider.Create(Me.VariableSection, AddressOf GetListFilter)
        _searchItemsProvider = ListItemsProvider.Create(Me.VariableSection, AddressOf GetListFilter)
        _queryItemsProvider = ListItemsProvider.Create(Me.VariableSection, AddressOf GetListFilter)

        _comboItemsProvider.IsDistinct = Me.VariableType.IsDistinct
        _searchItemsProvider.IsDistinct = Me.VariableType.IsDistinct
        _queryItemsProvider.IsDistinct = Me.VariableType.IsDistinct

        If Me.VariableType.IsDistinct Then

            ' The display column always comes first, and distinct columns follow in order with
            ' blanks and repeats skipped. For example, display "Name" with distinct columns
            ' "Code", "", "Name" yields Name, Code.
            Dim distinctColumnRefs As New List(Of String)
            distinctColumnRefs.Add(VariableType.DisplayColumnRef)

            For Each dc As DistinctColumnSection In Me.VariableType.DistinctColumns
                If Not String.IsNullOrWhiteSpace(dc.ColumnRef) _
                                    AndAlso Not distinctColumnRefs.Contains(dc.ColumnRef) Then
                    distinctColumnRefs.Add(dc.ColumnRef)
                End If
            Next
            If distinctColumnRefs.Count > 0 Then
                _comboItemsProvider.DistinctColumns.AddRange(distinctColumnRefs)
                _searchItemsProvider.DistinctColumns.AddRange(distinctColumnRefs)
                _queryItemsProvider.DistinctColumns.AddRange(distinctColumnRefs)
            End If
        End If

        _comboItemsProvider.IsAscending = Me.VariableType.IsAscending
        _searchItemsProvider.IsAscending = Me.VariableType.IsAscending
        _queryItemsProvider.IsAscending = Me.VariableType.IsAscending

        _comboItemsProvider.OrderByColumn = Me.VariableType.OrderByColumnRef
        _searchItemsProvider.OrderByColumn = Me.VariableType.OrderByColumnRef
        _queryItemsProvider.OrderByColumn = Me.VariableType.OrderByColumnRef

        ' Only the search provider takes the configured filter mode. The query provider is fixed
        ' to Contains, and the combo provider keeps its own default.
        _searchItemsProvider.FilterMode = CType(Me.VariableType.SearchFilterMode, Settings.SearchFilterMode)
        _queryItemsProvider.FilterMode = Settings.SearchFilterMode.Contains

        _displayColumnRef = Me.VariableType.DisplayColumnRef
    End Sub


    ''' <summary>
    ''' Invoked after a selection change made through the SelectedRow setter or RevertToDefaultRow,
    ''' but not after SetSelectedRow.
    ''' </summary>
    Public Property OnSelectedRowChanged As Action

    Private _selectedRow As DataRow
    ''' <summary>
    ''' The setter stores the row, pushes its column values into the referenced targets, and then
    ''' fires the callback, in that order.
    ''' </summary>
    Public Property SelectedRow As DataRow
        Get
            Return _selectedRow
        End Get
        Set(row As DataRow)
            Me._selectedRow = row
            UpdateReferencedVariablesBySelectedRow()
            If OnSelectedRowChanged IsNot Nothing Then
                OnSelectedRowChanged.Invoke()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the row only, with no target writes and no callback. RevertToDefaultRow uses it so
    ''' that reverting does not overwrite the referenced variables.
    ''' </summary>
    Public Sub SetSelectedRow(row As DataRow)
        Me._selectedRow = row
    End Sub

    Private _revertingDefaultRow As Boolean = False
    ''' <summary>
    ''' The flag stops re-entry, for example when the callback itself asks to revert again.
    ''' </summary>
    Public Sub RevertToDefaultRow()
        If _revertingDefaultRow Then Return
        _revertingDefaultRow = True
        ' Builds a one-column row that holds the variable's current value under the display
        ' column, so the editor can show it even when no list row matches.
        Dim row As New DataRow(_displayColumnRef)
        Dim dispValue As String = Me.Variable.Value

        row.Fields(_displayColumnRef) = dispValue
        SetSelectedRow(row)
        If OnSelectedRowChanged IsNot Nothing Then
            OnSelectedRowChanged.Invoke()
        End If

        _revertingDefaultRow = False
    End Sub

    Private _isUpdatingReferencedVariables As Boolean = False
    Public ReadOnly Property IsUpdatingReferencedVariables As Boolean
        Get
            Return _isUpdatingReferencedVariables
        End Get
    End Property

    ''' <summary>
    ''' Copies the selected row into the variable. The primary target gets the field named by the
    ''' primary target's column, and each secondary target gets its own column's field. When there
    ''' is no row or the field is missing, an empty string is written, so clearing the selection
    ''' blanks every target.
    ''' </summary>
    Public Sub UpdateReferencedVariablesBySelectedRow()
        Try
            ' Other code can read IsUpdatingReferencedVariables during these writes. The Finally
            ' block resets the flag even if a write throws.
            _isUpdatingReferencedVariables = True

            Dim listVariableType As ListVariableTypeSection = DirectCast(Me.Variable.VariableType, ListVariableTypeProxy).VariableType

            Dim targetSection As VariableTargetSection = Me.Variable.Definition.ResolveValueTarget(Me.Variable.Definition.PrimaryTarget)
            Dim columnId As String = String.Empty
            Dim column As DataColumnSection = Me.Variable.Definition.PrimaryTarget.Column
            If column IsNot Nothing Then
                columnId = column.Id
            End If

            Dim value As String = String.Empty
            ' For example, if the selected row holds Id "7" and Name "Bolt" and the primary column
            ' is Id, the primary target receives "7".
            If _selectedRow IsNot Nothing AndAlso _selectedRow.Fields.ContainsKey(columnId) Then
                value = Me.SelectedRow.Fields.Item(columnId)
            End If
            Me.Variable.Item(targetSection) = value

            ' Secondary targets are handled in index order, and each is resolved through
            ' ResolveValueTarget, just as the primary target is.
            For i = 0 To Me.Variable.Definition.SecondaryTargets.Count - 1
                Dim secondaryTarget As VariableTargetSection = Me.Variable.Definition.SecondaryTargets(i)
                Dim ssTargetSection As VariableTargetSection = Me.Variable.Definition.ResolveValueTarget(secondaryTarget)
                Dim ssvalue As String = String.Empty
                Dim ssColumnId As String = String.Empty
                Dim ssColumn As DataColumnSection = secondaryTarget.Column
                If ssColumn IsNot Nothing Then
                    ssColumnId = ssColumn.Id
                End If

                If _selectedRow IsNot Nothing AndAlso _selectedRow.Fields.ContainsKey(ssColumnId) Then
                    ssvalue = _selectedRow.Fields.Item(ssColumnId)
                End If
                Me.Variable.Item(ssTargetSection) = ssvalue
            Next

        Finally
            _isUpdatingReferencedVariables = False
        End Try
    End Sub

    Private Function GetListFilter() As Dictionary(Of String, String)
        Return _filters
    End Function

    Public Sub WriteTextValueToSelections(value As String)
        Dim row As New DataRow(_displayColumnRef)
        row.Fields.Item(_displayColumnRef) = value
        SelectedRow = row
    End Sub

    ''' <summary>
    ''' Maps a filter column reference to the value it must match. A missing key means that column
    ''' is not filtered.
    ''' </summary>
    Private _filters As New Dictionary(Of String, String)

    Private _isUpdatingListFilter As Boolean = False
    ''' <summary>
    ''' Rebuilds _filters from the variables referenced by the list definition's filters, then drops
    ''' the selection if it no longer fits the filtered list.
    ''' </summary>
    Public Sub UpdateListFilter()

        ' Guards against re-entry while the filters are being rebuilt.
        If _isUpdatingListFilter Then
            Return
        End If

        _isUpdatingListFilter = True
        Dim shouldRefreshLists As Boolean = False

        Using traceCat As New TraceCategory("Updating list filters")
            For Each listFilter As ListFilterSection In Me.VariableType.ListFilters
                If listFilter.IsFullyDefined Then
                    Dim paramVarSection As VariableSection = Me.VariableSection.Root.FindChild(Of VariableSection)(listFilter.VariableRef)
                    Dim filterVariableProxy As VariableProxy = Me.Variable.ProxySource(paramVarSection.Id)
                    ' A missing or disposed source proxy leaves that column's existing filter
                    ' entry untouched.
                    If filterVariableProxy Is Nothing OrElse filterVariableProxy.IsDisposed Then
                        Continue For
                    End If
                    Dim filterValue As String = filterVariableProxy.Value
                    ' An empty value removes the filter and a different value replaces it. Only a
                    ' real change sets the refresh flag. For example, "Type" filtered on "A" whose
                    ' source becomes "B" is replaced and flags a refresh, while staying "A" does
                    ' nothing.
                    If String.IsNullOrEmpty(filterValue) Then
                        If _filters.ContainsKey(listFilter.ColumnRef) Then
                            _filters.Remove(listFilter.ColumnRef)
                            shouldRefreshLists = True
                        End If
                    ElseIf Not _filters.ContainsKey(listFilter.ColumnRef) _
                       OrElse _filters(listFilter.ColumnRef) <> filterValue Then
                        _filters(listFilter.ColumnRef) = filterValue
                        shouldRefreshLists = True
                    End If
                End If
            Next
        End Using

        ' The selection is cleared only when all of these hold: filters changed, a non-empty row
        ' is selected, the combo provider no longer contains it, and the mode is not input-only.
        ' Clearing through SelectedRow also blanks the targets.
        If shouldRefreshLists _
           AndAlso Me._selectedRow IsNot Nothing _
           AndAlso Not Me._selectedRow.IsEmpty _
           AndAlso Not Me._comboItemsProvider.Contains(Me._selectedRow) _
           AndAlso Me.VariableType.EditMode <> ListEditMode.InputOnly Then
            ' The filters have changed and the selected row could not be found in list results. Therefore, reset the selected row
            ' Filters are used to filter search and combo boxes
            ' Query filter does not filter out results which are not contained in the referenced variables.            
            Me.SelectedRow = Nothing

        End If
        _isUpdatingListFilter = False

    End Sub

#Region "Default Value Methods"

    ''' <summary>
    ''' Looks up the default as a starts-with filter on the query provider and takes the first
    ''' match. That filter stays set on the query provider afterwards.
    ''' </summary>
    Private Sub DoDefaultValue()
        _queryItemsProvider.StartsWithFilter = Me.DefaultValue
        Dim firstRow As DataRow = _queryItemsProvider.FetchRange(0, 1).FirstOrDefault
        If Me.VariableType.EditMode = ListEditMode.InputOnly Then
            ' In input-only mode, free text is allowed, so a default with no matching row is still
            ' written as a one-column row.
            If firstRow Is Nothing Then
                WriteTextValueToSelections(Me.DefaultValue)
            Else
                Me.SelectedRow = firstRow
                UpdateReferencedVariablesBySelectedRow()
            End If
        ElseIf firstRow IsNot Nothing Then
            Me.SelectedRow = firstRow
            UpdateReferencedVariablesBySelectedRow()
        End If

    End Sub

    ''' <summary>
    ''' Unlike the base version, expression defaults get no special case. The default is applied
    ''' only when ApplyWhenEmpty is set and the value is empty, and it is resolved through the list
    ''' lookup instead of being written directly.
    ''' </summary>
    Public Overrides Sub ApplyDefaultValue()
        If Me.Variable.DefaultValueType Is Nothing Then
            Return
        End If

        If Me.Variable.DefaultValueType.ApplyWhenEmpty AndAlso IsValueEmpty Then
            DoDefaultValue()
        End If

        Return
    End Sub

    ''' <summary>
    ''' Runs the list lookup regardless of the current value.
    ''' </summary>
    Public Overrides Sub ForceDefaultValue()
        DoDefaultValue()
    End Sub

#End Region


    Public Overrides Sub NotifyValueChanged()
        MyBase.NotifyValueChanged()
        ' Listeners are called after the base notification, in the order they were added.
        _listeners.ForEach(Sub(l)
                               l.OnValueChanged(Me)
                           End Sub)
    End Sub

    ''' <summary>
    ''' Refreshes the filters when the changed cache item's Id equals the parameter path of any
    ''' filter's source variable. If several filters share that item, UpdateListFilter runs once per
    ''' filter, and runs after the first find nothing new. The base result is returned unchanged.
    ''' </summary>
    Public Overrides Function HandleCacheItemValueChanged(item As CacheItem) As Boolean
        Dim handled As Boolean = MyBase.HandleCacheItemValueChanged(item)
        For Each filterCol As ListFilterSection In Me.VariableType.ListFilters
            If filterCol.IsFullyDefined Then
                Dim paramVarSection As VariableSection = Me.Variable.Definition.Root.FindChild(Of VariableSection)(filterCol.VariableRef)
                Dim paramId As String = paramVarSection.PrimaryTarget.ParameterPath
                If paramId = item.Id Then
                    UpdateListFilter()
                End If
            End If
        Next
        Return handled
    End Function

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New ListPresenter2(documentManagerMode.Presenter, Variable)
    End Function
End Class

Public Class UserVariableTypeProxy
    Inherits VariableTypeProxy

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)
    End Sub

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Throw New NotImplementedException
    End Function

End Class

Public Class NumberSequenceVariableTypeProxy
    Inherits VariableTypeProxy
    Implements SolbeLia.ObveVik.INumberSequenceDefaultValueProvider

    Private _generator As SolbeLia.NumberGenerator.NumberGeneratorBase

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)
    End Sub

    ''' <summary>
    ''' The cast assumes the definition's type is a number-sequence section.
    ''' </summary>
    Public ReadOnly Property SequenceType() As NumberSequenceVariableTypeSection
        Get
            Return DirectCast(Me.Variable.Definition.Type, NumberSequenceVariableTypeSection)
        End Get
    End Property

    ''' <summary>
    ''' Stores the sequence's next number in the variable, whereas GetNextNumber1 only returns it.
    ''' </summary>
    Public Sub GetNextNumber()
        Me.Variable.Value = Me.SequenceType.GetNextNumber
    End Sub

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New NumberSequencePresenter(documentManagerMode.Presenter, Variable)
    End Function

    Public Function GetNextNumber1() As String Implements INumberSequenceDefaultValueProvider.GetNextNumber
        Return Me.SequenceType.GetNextNumber
    End Function

#Region "Default Value Methods"

    Public Overrides Sub ApplyDefaultValue()
        ' Apply default value only if the value is empty
        If Me.Variable.DefaultValueType Is Nothing Then
            Return
        End If

        If Me.Variable.DefaultValueType.ApplyWhenEmpty AndAlso IsValueEmpty Then
            ' Hands over a function that reads DefaultValue rather than the value itself, so when
            ' the number is produced is up to SetDefaultValue.
            Me.Variable.SetDefaultValue(Function() DefaultValue)
        End If
    End Sub

    ''' <summary>
    ''' Same as ApplyDefaultValue but without the empty-value check.
    ''' </summary>
    Public Overrides Sub ForceDefaultValue()
        If Me.Variable.DefaultValueType Is Nothing Then
            Return
        End If

        ' Allows the calling process to apply the next number in the sequence to the variables default value type by forcing the reset of the default value
        Me.Variable.SetDefaultValue(Function() DefaultValue)
    End Sub

#End Region

#Region "NumberSequenceVariableException Class"

    Public Class NumberSequenceVariableException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String,
                        innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

#End Region

End Class

Public Class ColorVariableTypeProxy
    Inherits VariableTypeProxy

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)
    End Sub

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Throw New NotImplementedException
    End Function
End Class

Public Class CommandVariableTypeProxy
    Inherits VariableTypeProxy

    Public Sub New(variable As VariableProxy)
        MyBase.New(variable)
    End Sub

    Public ReadOnly Property CommandType() As CommandVariableTypeSection
        Get
            Return DirectCast(Me.Variable.Definition.Type, CommandVariableTypeSection)
        End Get
    End Property

    ''' <summary>
    ''' In VB, field initializers run right after MyBase.New, so Variable is already set when
    ''' CommandType is read. The activity is captured once, at construction.
    ''' </summary>
    Private _activity As ActivitySection = CommandType.Activity

    Public ReadOnly Property Activity As ActivitySection
        Get
            Return _activity
        End Get
    End Property

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New CommandVariableTypePresenter(documentManagerMode.Presenter, Variable)
    End Function
End Class

Public Class DateVariableTypeProxy
    Inherits VariableTypeProxy
    Implements IDateDefaultValueProvider

    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)
    End Sub

    Public ReadOnly Property DateType() As DateVariableTypeSection
        Get
            Return DirectCast(Me.Variable.Definition.Type, DateVariableTypeSection)
        End Get
    End Property

    Public Overloads Function GetDate(d As DateTime) As String Implements IDateDefaultValueProvider.GetDate
        Return Me.DateType.GetDate(d)
    End Function

    Public Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
        Return Me.DateType.GetTodayDate
    End Function

    ''' <summary>
    ''' Compares formatted strings exactly, so a stored date written in another layout does not
    ''' count as today even if it is the same day.
    ''' </summary>
    Public ReadOnly Property IsTodayDate As Boolean
        Get
            Dim todayDate As String = Me.DateType.GetTodayDate
            Dim variableDate As String = Me.Variable.Value

            Return String.Equals(todayDate, variableDate, StringComparison.InvariantCulture)
        End Get
    End Property

    ''' <summary>
    ''' Setting a value formats it with the definition, and Nothing stores an empty string. The
    ''' setter then calls Variable.NotifyValueChanged itself, so bindings refresh without waiting
    ''' for another change.
    ''' </summary>
    Public Property TypedValue() As DateTime?
        Set(value As DateTime?)
            If value Is Nothing Then
                Me.Variable.Value = String.Empty
            Else
                Me.Variable.Value = Me.Datetype.GetDate(value)
            End If

            Me.Variable.NotifyValueChanged()

        End Set
        Get
            ' Starts as Nothing. An empty value, or text that does not parse exactly in
            ' DateType.Format under the invariant culture, is returned as Nothing because the
            ' parse exception is swallowed.
            Dim dtValue As New DateTime?

            Dim varValue As String = Me.Variable.Value
            If String.IsNullOrEmpty(varValue) Then

            Else
                Try
                    dtValue = DateTime.ParseExact(varValue, DateType.Format, Globalization.CultureInfo.InvariantCulture)
                Catch ex As Exception

                End Try

            End If

            Return dtValue
        End Get
    End Property

    ''' <summary>
    ''' Also raises the change for TypedValue, so the DateTime view refreshes with the string.
    ''' </summary>
    Public Overrides Sub NotifyValueChanged()
        MyBase.NotifyValueChanged()
        OnPropertyChanged(New PropertyChangedEventArgs("TypedValue"))
    End Sub

    Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
        Return New DatePresenter(documentManagerMode.Presenter, Variable)
    End Function


End Class

End Namespace
