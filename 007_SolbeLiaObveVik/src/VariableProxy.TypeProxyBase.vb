Imports System.ComponentModel
Imports SolbeLia.Library
Imports System.Reactive.Disposables
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
    Partial Public MustInherit Class VariableProxy
        Implements INotifyPropertyChanged, IDisposable, IVariable

        ''' <summary>
        ''' A disposed variable ignores every feed. Any feed that is not a CacheItemValueChangedFeed
        ''' is dropped as well.
        ''' </summary>
        Protected Overridable Sub HandleCacheItemFeed(feed As FeedBase)
            'If we are already disposed then we should ignore this feed
            If _isDisposed Then Return

            'We are only interested in ID Changed feeds
            Dim cacheItemFeed = TryCast(feed, CacheItemValueChangedFeed)
            If cacheItemFeed Is Nothing Then Return

            For Each readTargetDefinition In _readValueFrom
                'A variable usually propigates down tothe target but in this case we must have some
                'custom property to propigate ourselves.
                If (cacheItemFeed.CacheItem.Id = readTargetDefinition.ParameterPath) Then
                    'Just call this so that SQT will fire an event there is a configuration change.
                    NotifyValueChanged()
                    ' Returning here means a feed for one of our own read targets skips both the
                    ' variable type handler and NotifyCacheItemFeed below. Only feeds for other
                    ' cache items reach those calls.
                    Return
                End If
            Next

            ' Forwarded only when a variable type is present, so it can react before general
            ' subscribers are notified below.
            If (VariableType IsNot Nothing) Then
                'VariableType needs to know this is coming so we can
                'fire append and remove events from QueryTables
                VariableType.HandleCacheItemValueChanged(cacheItemFeed.CacheItem)
            End If

            'We are interested in ALL ID Changed feeds going to our variable object.
            NotifyCacheItemFeed(cacheItemFeed.CacheItem)
        End Sub


#Region " IsDisposed "

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

#End Region

        ''' <summary>
        ''' _isDisposed is set even when disposing is False, so any later call, and every later
        ''' feed, becomes a no-op.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _isDisposed Then
                If (disposing) Then
                    _definition = Nothing
                    _readValueFrom = Nothing
                    _writeValueTo = Nothing
                    _legacyDatas = Nothing

                    ' The variable type proxy is disposed by its variable before the reference is
                    ' dropped.
                    If _variableType IsNot Nothing Then _variableType.Dispose()
                    _variableType = Nothing
                End If
            End If

            _isDisposed = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The result is the runtime type name, a space, and the definition name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.GetType().Name + " " + _definition.Name
        End Function

        ''' <summary>
        ''' This clears the user-changed flag on every cache item of this variable.
        ''' </summary>
        Friend Sub ResetChangedByUserFlag()
            For Each cacheItem In GetCacheItems()
                cacheItem.IsChangedByUser = False
            Next
        End Sub

        ''' <summary>
        ''' This captures IsChangedByUser now and restores it when the returned object is disposed.
        ''' Wrapping programmatic writes in a Using block therefore keeps them from changing the
        ''' flag.
        ''' </summary>
        Friend Function KeepUnchangdByUser() As IDisposable
            Dim value = Me.IsChangedByUser
            Return Disposable.Create(Sub()
                                         Me.IsChangedByUser = value
                                     End Sub)
        End Function

        Public MustInherit Class VariableTypeProxy
            Implements INotifyPropertyChanged
            Implements IDefaultValueProvider
            Implements IDocumentExpressionDefaultValueProvider
            Implements IDisposable

            Private _definition As VariableTypeSection
            Private _variable As VariableProxy

            Public MustOverride Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) _
                As InputPresenterBase

            ''' <summary>
            ''' Only the variable is checked. The definition section is stored as passed.
            ''' </summary>
            Protected Sub New(variable As VariableProxy, definition As VariableTypeSection)
                If variable Is Nothing Then
                    Dim message = String.Format("Failed to create object of type {0}. Parameter of type {1} is null.",
                                                Me.GetType().Name, GetType(VariableProxy).Name)
                    Throw New ArgumentNullException("variable", message)
                End If

                _variable = variable
                _definition = definition
            End Sub

            Public ReadOnly Property Definition As VariableTypeSection
                Get
                    Return _definition
                End Get
            End Property

            Public ReadOnly Property Variable As VariableProxy
                Get
                    Return _variable
                End Get
            End Property

            ''' <summary>
            ''' By default no cache item change is handled. Subclasses override this to react.
            ''' </summary>
            Public Overridable Function HandleCacheItemValueChanged(item As CacheItem) As Boolean
                Return False
            End Function

            Public Overridable Sub NotifyValueChanged()
            End Sub

            Public Event PropertyChanged As PropertyChangedEventHandler _
               Implements INotifyPropertyChanged.PropertyChanged
            Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
                RaiseEvent PropertyChanged(Me, e)
            End Sub

            ''' <summary>
            ''' With no DefaultValueType the default is an empty string. Otherwise the value comes
            ''' from GetDefaultValue with this proxy as the provider.
            ''' </summary>
            Public Overridable ReadOnly Property DefaultValue As String _

                Get
                    Dim definition = _variable.Definition

                    Dim result As String

                    If _variable.DefaultValueType IsNot Nothing Then
                        result = _variable.DefaultValueType.GetDefaultValue(Me)
                    Else
                        result = String.Empty
                    End If

                    Return result
                End Get
            End Property

            Public Overridable ReadOnly Property OverrideHasDefaultValue As Boolean
                Get
                    Return False
                End Get
            End Property

            Public Overridable ReadOnly Property CanBeDeleted As Boolean
                Get
                    Return True
                End Get
            End Property

            ''' <summary>
            ''' True for both Nothing and an empty string.
            ''' </summary>
            Protected ReadOnly Property IsValueEmpty As Boolean
                Get
                    Dim value = Variable.Value
                    Dim isEmpty = String.IsNullOrEmpty(value)
                    Return isEmpty
                End Get
            End Property

            Public Overridable Function GetValue() As String
                Return _variable.InternalGetValue()
            End Function

            Public Overridable Sub ClearValue()
                Variable.Value = Nothing
            End Sub

            ''' <summary>
            ''' The order of checks matters. Document-expression defaults are always re-bound,
            ''' whatever the current value. Other defaults are applied only when ApplyWhenEmpty is
            ''' set and the value is null or empty, so an existing value is never overwritten here.
            ''' </summary>
            Public Overridable Sub ApplyDefaultValue()
                If _variable.DefaultValueType Is Nothing Then Return

                'If this is a document expression then we do not need to check if value is empty.
                'This is because document expressions are both an editor and a default.
                If TypeOf _variable.DefaultValueType Is DocumentExpressionDefaultValue Then
                    _variable.SetExpressionDefaultValue(Function() Me.DefaultValue)
                    Return
                End If

                ' Do not apply default value to varaibles because they are not
                ' complete until is applied. Once variables are being edited, then
                ' accept and then for this to fire. A variables editor may never
                ' fire i.e. for document expression varaibles
                If Not _variable.DefaultValueType.ApplyWhenEmpty Then Return

                'If the variable already has a value then don't use the default value
                Dim isEmpty = Me.IsValueEmpty
                If Not isEmpty Then Return

                'We have only set a default value if our editor has no value
                _variable.Value = Me.DefaultValue
                ' This runs only after the default has been copied into Value.
                _variable.SetDefaultValue(Nothing)
            End Sub

            ''' <summary>
            ''' This is the same as ApplyDefaultValue but without the ApplyWhenEmpty and empty-value
            ''' checks, so an existing value is overwritten.
            ''' </summary>
            Public Overridable Sub ForceDefaultValue()
                If _variable.DefaultValueType Is Nothing Then Return

                If TypeOf _variable.DefaultValueType Is DocumentExpressionDefaultValue Then
                    _variable.SetExpressionDefaultValue(Function() Me.DefaultValue)
                    Return
                End If

                _variable.Value = Me.DefaultValue
                _variable.SetDefaultValue(Nothing)
            End Sub

            ''' <summary>
            ''' An Item whose BOM row is a cut-list item uses "@@@"; every other source uses "@@".
            ''' </summary>
            Public Function GetConfigurationSeparator() As String _
                Implements IDocumentExpressionDefaultValueProvider.GetConfigurationSeparator
                Const NormalSeparator = "@@"
                Const CutListItemSeparator = "@@@"

                Dim itemVariable = TryCast(_variable, ItemVariableProxy)
                If itemVariable IsNot Nothing Then
                    Dim item = TryCast(itemVariable.ProxySource, Item)
                    If item IsNot Nothing Then
                        If item.BomRow.IsCutListItem Then
                            Dim configurationName = item.InternalBomRow.ConfigurationName

                            Return CutListItemSeparator
                        End If
                    End If
                End If

                Return NormalSeparator
            End Function

            ''' <summary>
            ''' Cut-list rows take their configuration name from the internal BOM row. Other sources
            ''' use the referenced configuration, or an empty string when there is none.
            ''' </summary>
            Public Function GetConfigurationName() As String _
                Implements IDocumentExpressionDefaultValueProvider.GetConfigurationName
                Dim itemVariable = TryCast(_variable, ItemVariableProxy)
                If itemVariable IsNot Nothing Then
                    Dim item = TryCast(itemVariable.ProxySource, Item)
                    If item IsNot Nothing Then
                        If item.BomRow.IsCutListItem Then
                            Dim configurationName = item.InternalBomRow.ConfigurationName

                            Return configurationName
                        End If
                    End If
                End If

                If _variable.ProxySource.ReferencedConfiguration Is Nothing Then Return String.Empty

                Return _variable.ProxySource.ReferencedConfiguration.ConfigurationName
            End Function

            ''' <summary>
            ''' Resolution order for an Item on a non-part row: a cut-list row returns the
            ''' referenced configuration's feature name, and any other row returns empty. A part row
            ''' reads the first cut-list child from its document. Other sources use the
            ''' configuration's feature name, or fall back to the referenced document when the
            ''' configuration has no feature. With no configuration at all, the result is empty.
            ''' </summary>
            Public Function GetCutListItemName() As String _
                Implements IDocumentExpressionDefaultValueProvider.GetCutListItemName
                Dim DoGetFirstCutListName As Func(Of BomRow, DocumentReference, String) =
                    Function(bomRow As BomRow, docRef As DocumentReference) As String

                        Dim doc As Interfaces.Cad.IDocument

                        ' A document that is already loaded is preferred. Otherwise the file is
                        ' loaded from disk, but only if it exists; a missing file yields an empty
                        ' name. When bomRow is Nothing, docRef must be set.
                        If bomRow Is Nothing Then
                            If docRef.Document Is Nothing Then
                                If Not IO.File.Exists(docRef.FullPath) Then
                                    'Return an empty name to indicate that the file doesn't exist
                                    Return String.Empty
                                End If

                                doc = docRef.DocumentReferences.GetDocument(docRef.FullPath, Nothing)
                            Else
                                doc = docRef.Document
                            End If
                        Else
                            If bomRow.ReferencedDocument Is Nothing OrElse bomRow.ReferencedDocument.Document Is Nothing Then
                                If Not IO.File.Exists(bomRow.FullPath) Then
                                    'Return an empty name to indicate that the file doesn't exist
                                    Return String.Empty
                                End If

                                doc = bomRow.Mode.DocumentReferences.GetDocument(bomRow.FullPath, Nothing)
                            Else
                                doc = bomRow.ReferencedDocument.Document
                            End If
                        End If
                        Dim Features = doc.Features.Values
                        ' Only the first CutList feature is considered, and only its first child
                        ' below. The result therefore depends on the order of these collections.
                        Dim CutListParent = Features.Where(Function(f) f.Type = SolbeLia.Interfaces.Cad.FeatureType.CutListItems).FirstOrDefault

                        If CutListParent Is Nothing Then
                            'Return an empty name to indicate that there are no cut list children
                            Trace.TraceError("Parent feature was nothing. Return empty cut-list name.")
                            Return String.Empty
                        End If

                        Dim CutListChild = CutListParent.ChildFeatures.Values.FirstOrDefault

                        If CutListChild Is Nothing Then
                            'Return an empty name to indicate that there are no cut list children
                            Trace.TraceError("First child feature of parent feature was null. Return empty cut-list name.")
                            Return String.Empty
                        End If

                        Dim cutListName = CutListChild.Name
                        Trace.TraceError("Return cut-list-name: " & cutListName)
                        Return cutListName
                    End Function

                ' Trace output from the whole resolution is grouped under one category.
                Using New TraceCategory

                    Dim itemVariable = TryCast(_variable, ItemVariableProxy)
                    If itemVariable IsNot Nothing Then
                        Dim item = TryCast(itemVariable.ProxySource, Item)
                        If item IsNot Nothing Then
                            Dim bomRow = item.InternalBomRow

                            If Not bomRow.IsPart Then
                                'Do we need to check if a bomRow is a part? Does this not need
                                'to be checked for non-part items? 
                                Trace.WriteLine("BomRow is not a part.")

                                If bomRow.IsCutListItem Then
                                    Trace.WriteLine("BomRow is a cut-list-item")

                                    If item.ReferencedConfiguration IsNot Nothing Then
                                        Trace.WriteLine("Returning cut list name: " & item.ReferencedConfiguration.ReferencedFeatureName)
                                        Return item.ReferencedConfiguration.ReferencedFeatureName
                                    Else
                                        Trace.TraceError("Referenced configuration was null. Returning empty cut-list name.")
                                        Return String.Empty
                                    End If
                                Else
                                    Trace.TraceError("BomRow was not a cut-list-item. Returning empty cut-list name.")
                                    Return String.Empty
                                End If
                            Else
                                Trace.WriteLine("BomRow is a part.")
                                Dim cutListName As String = String.Empty

                                Using New TraceCategory("GetFirstCutListName")

                                    Return DoGetFirstCutListName(bomRow, Nothing)

                                End Using
                            End If

                        End If
                    End If

                    If _variable.ProxySource.ReferencedConfiguration Is Nothing Then
                        Return String.Empty
                    ElseIf _variable.ProxySource.ReferencedConfiguration.Feature Is Nothing Then
                        Return DoGetFirstCutListName(Nothing, _variable.ProxySource.ReferencedDocument)
                    Else
                        Return _variable.ProxySource.ReferencedConfiguration.Feature.Name
                    End If

                End Using
            End Function

            Public Function GetModelFileName() As String _
                Implements IDocumentExpressionDefaultValueProvider.GetModelFileName
                ' Empty when the source has no referenced document.
                If _variable.ProxySource.ReferencedDocument Is Nothing Then Return String.Empty
                Return _variable.ProxySource.ReferencedDocument.FileName
            End Function

            Public Overridable Function IsInterestedInValueChanges(cacheItem As CacheItem) As Boolean
                Return False
            End Function

            Protected Overridable Sub Dispose(disposing As Boolean)
                If Not disposedValue Then

                    disposedValue = True
                End If
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                Dispose(True)
                GC.SuppressFinalize(Me)
            End Sub

            Private disposedValue As Boolean
        End Class

        Public MustInherit Class TypedVariableTypeProxy(Of T As VariableTypeSection)
            Inherits VariableProxy.VariableTypeProxy

            Protected Sub New(variable As VariableProxy, definition As T)
                MyBase.New(variable, definition)
            End Sub

            ''' <summary>
            ''' This shadows rather than overrides, so callers holding a VariableTypeProxy reference
            ''' still get the untyped section.
            ''' </summary>
            Public Shadows ReadOnly Property Definition As T
                Get
                    Return MyBase.Definition
                End Get
            End Property
        End Class

        Public Class TextVariableTypeProxy
            Inherits VariableProxy.VariableTypeProxy

            Friend Sub New(variable As VariableProxy, definition As TextVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) _
                As InputPresenterBase
                Dim presenter As New TextInputPresenter(documentManagerMode.Presenter, Variable, False)
                Return presenter
            End Function
        End Class

        Public Class SelectorVariableTypeProxy
            Inherits VariableProxy.TypedVariableTypeProxy(Of SelectorVariableTypeSection)

            Private _previewVariableType As CustomPropertyVariableTargetSection

            ''' <summary>
            ''' A preview target exists only when the primary target is a custom property. Its name
            ''' is the primary name plus "_PREVIEW", so "Material" becomes "Material_PREVIEW", and
            ''' it shares the primary target's ValueSource.
            ''' </summary>
            Friend Sub New(variable As VariableProxy, definition As SelectorVariableTypeSection)
                MyBase.New(variable, definition)
                Dim primaryTarget = TryCast(Me.Variable.Definition.PrimaryTarget, CustomPropertyVariableTargetSection)
                If primaryTarget Is Nothing Then Return
                Dim clone As VariableTargetSection = New VariableTargetSection
                _previewVariableType = New CustomPropertyVariableTargetSection
                _previewVariableType.PropertyName = String.Format("{0}_PREVIEW", primaryTarget.PropertyName)
                _previewVariableType.ValueSource = primaryTarget.ValueSource
            End Sub

            Public Property RawData As String
                Get
                    Return String.Empty
                End Get
                Set(value As String)

                End Set
            End Property

            Public Function GetPreviewValue() As String
                ' "NO PREVIEW" is returned as text whenever no preview target could be built.
                If _previewVariableType Is Nothing Then Return "NO PREVIEW"
                Return Variable(_previewVariableType)
            End Function

            Public Sub UpdatePreviewValue(value As String)
                ' Without a preview target, the update is ignored.
                If _previewVariableType Is Nothing Then Return
                Variable(_previewVariableType) = value
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Dim cli = New SelectorPresenter(documentManagerMode.Presenter, Variable, False)
                Return cli
            End Function
        End Class

        Public Class ToggleVariableTypeProxy
            Inherits VariableProxy.TypedVariableTypeProxy(Of ToggleVariableTypeSection)

            Friend Sub New(variable As VariableProxy, definition As ToggleVariableTypeSection)
                MyBase.New(variable, definition)
            End Sub

            ''' <summary>
            ''' A toggle with no FalseValue cannot be deleted, because an empty value is how it
            ''' represents False.
            ''' </summary>
            Public Overrides ReadOnly Property CanBeDeleted As Boolean
                Get
                    Return Not String.IsNullOrEmpty(Me.Definition.FalseValue)
                End Get
            End Property

            ''' <summary>
            ''' An empty value reads as False only when there is at most one option and no
            ''' FalseValue is defined; otherwise it reads as Nothing. Non-empty values are compared
            ''' case-insensitively, so TrueValue "Yes" matches "YES". A value matching neither
            ''' option reads as Nothing.
            ''' </summary>
            Public Property TypedValue As Boolean?
                Get
                    Dim value = Me.Variable.Value
                    If String.IsNullOrEmpty(value) Then
                        Dim isThereOnlyOneOption = Me.Variable.Values.Count <= 1
                        If isThereOnlyOneOption Then
                            Dim isThereNoFalseOption = String.IsNullOrEmpty(Me.Definition.FalseValue)
                            If isThereNoFalseOption Then
                                Return False
                            Else
                                Return Nothing
                            End If
                        Else
                            Return Nothing
                        End If
                    ElseIf value.ToUpper = Me.Definition.TrueValue.ToUpper Then
                        Return True
                    ElseIf Me.Definition.FalseValue IsNot Nothing AndAlso value.ToUpper = Me.Definition.FalseValue.ToUpper Then
                        Return False
                    Else
                        Return Nothing
                    End If
                End Get
                Set(value As Boolean?)
                    ' When FalseValue is empty, setting False writes an empty string. The getter
                    ' reads that back as False only under the single-option rule above.
                    If Not value.HasValue Then
                        Me.Variable.Value = String.Empty
                    ElseIf value.Value Then
                        Me.Variable.Value = Me.Definition.TrueValue
                    Else
                        Me.Variable.Value = Me.Definition.FalseValue
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Raising TypedValue here makes bindings re-read the toggle state after a value
            ''' change.
            ''' </summary>
            Public Overrides Sub NotifyValueChanged()
                MyBase.NotifyValueChanged()
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TypedValue)))
            End Sub

            Public Overrides Function CreateEditorPresenter(documentManagerMode As DocumentManagerMode) As InputPresenterBase
                Dim presenter = New TogglePresenter(documentManagerMode.Presenter, Variable, False)
                Return presenter
            End Function
        End Class

        Partial Public Class ListVariableTypeProxy
            Inherits VariableProxy.TypedVariableTypeProxy(Of ListVariableTypeSection)

            Private ReadOnly _listeners As List(Of IListProxyListener) = New  _
               List(Of IListProxyListener)()

            ''' <summary>
            ''' A listener that is already registered is not added a second time.
            ''' </summary>
            Public Sub AddListener(listener As IListProxyListener)
                If _listeners.Contains(listener) Then Return
                _listeners.Add(listener)
            End Sub

            ''' <summary>
            ''' Removing a listener that is not registered does nothing.
            ''' </summary>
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

            Public Sub New(variable As VariableProxy, definition As ListVariableTypeSection)
                MyBase.New(variable, definition)


                CreateList()

            End Sub

            Private ReadOnly Property VariableSection As VariableSection
                Get
                    Return Variable.Definition
                End Get
            End Property

            Private ReadOnly Property VariableType As ListVariableTypeSection
                Get
                    'This is a workaround on the built in ListVariableTypeSection
                    Return Variable.Definition.Type
                End Get
            End Property

            Protected Sub CreateList()

                ' Without a variable section no provider is created, and the three provider
                ' properties stay Nothing.
                If Me.VariableSection Is Nothing Then Return

                ' All three providers receive the same filter delegate. GetListFilter returns the
                ' single _filters instance, so any change to it reaches every provider.
                _comboItemsProvider = ListItemsProvider.Create(Me.VariableSection, AddressOf GetListFilter)
                _searchItemsProvider = ListItemsProvider.Create(Me.VariableSection, AddressOf GetListFilter)
                _queryItemsProvider = ListItemsProvider.Create(Me.VariableSection, AddressOf GetListFilter)

                _comboItemsProvider.IsDistinct = VariableType.IsDistinct
                _searchItemsProvider.IsDistinct = VariableType.IsDistinct
                _queryItemsProvider.IsDistinct = VariableType.IsDistinct

                ' The display column always comes first. Distinct columns that are blank or
                ' already listed are skipped. For example, display "Name" with distinct "Name",
                ' "Size" and "" gives ["Name", "Size"].
                If VariableType.IsDistinct Then
                    'CI-747 Complex Lists can have primary target = display column (i.e. not path) or column (config specific property).
                    'Eliminating this variable and column binding makes a better variable definition.

                    Dim columns = New List(Of String) From {VariableType.DisplayColumnRef}

                    For Each col In VariableType.DistinctColumns
                        If Not String.IsNullOrWhiteSpace(col.ColumnRef) AndAlso Not columns.Contains(col.ColumnRef) Then
                            columns.Add(col.ColumnRef)
                        End If
                    Next

                    'NOTE --- Instead of manually add the distinct columns. We can utilize the list variable type to suggest them?
                    If columns.Count > 0 Then
                        _comboItemsProvider.DistinctColumns.AddRange(columns)
                        _searchItemsProvider.DistinctColumns.AddRange(columns)
                        _queryItemsProvider.DistinctColumns.AddRange(columns)
                    End If
                End If

                _comboItemsProvider.IsAscending = VariableType.IsAscending
                _searchItemsProvider.IsAscending = VariableType.IsAscending
                _queryItemsProvider.IsAscending = VariableType.IsAscending
                _comboItemsProvider.OrderByColumn = VariableType.OrderByColumnRef
                _searchItemsProvider.OrderByColumn = VariableType.OrderByColumnRef
                _queryItemsProvider.OrderByColumn = VariableType.OrderByColumnRef

                'NOTE --- Should the search items provider utilize the first field for search or the custom dropdown?
                _searchItemsProvider.FilterMode = VariableType.SearchFilterMode
                ' The query provider always filters with Contains, whatever SearchFilterMode the
                ' definition sets.
                _queryItemsProvider.FilterMode = SearchFilterMode.Contains

                _displayColumnRef = VariableType.DisplayColumnRef

            End Sub

            Public Property OnSelectedRowChanged As Action
            Private _selectedRow As DataRow
            ''' <summary>
            ''' The order in the setter is: store the row, push its values to the targets, then
            ''' invoke the callback. If pushing the values throws, the callback is not invoked.
            ''' </summary>
            Public Property SelectedRow As DataRow
                Get
                    Return _selectedRow
                End Get
                Set(value As DataRow)
                    _selectedRow = value
                    UpdateReferencedVariablesBySelectedRow()

                    'NOTE --- Should get called by UpdateTargetSchema Cancel and Apply commands.
                    If OnSelectedRowChanged IsNot Nothing Then
                        OnSelectedRowChanged.Invoke()
                    End If
                End Set
            End Property

            ''' <summary>
            ''' This stores the row only. No target is written and OnSelectedRowChanged is not
            ''' invoked, unlike the SelectedRow setter.
            ''' </summary>
            Public Sub SetSelectedRow(row As DataRow)
                'Use backing field
                _selectedRow = row

                'Note --- Set backing field directly and avoid UpdateReferencedVariablesBySelectedRow avoidable update? 
                'I.E. will be calling twice the 2nd time being the implicit call by text value changed listener.

                'NOTE --- There are discrepancies between reverting to the default row instead of the first row.
                ' Currently variables perform a delayed validate. So performance is not be impacted with this.

            End Sub

            'NOTE --- Possible cyclic issue?
            Private _revertingDefaultRow As Boolean = False
            ''' <summary>
            ''' This is guarded against re-entry while a revert is already running. It selects a
            ''' one-field row holding the current value under the display column, and it goes
            ''' through SetSelectedRow, so no target values are rewritten before the callback fires.
            ''' </summary>
            Public Sub RevertToDefaultRow()
                If (_revertingDefaultRow) Then Return

                'Note --- When expanding a combobox list select the row that is the default value instead of the row collection. 
                _revertingDefaultRow = True

                Dim dr = New DataRow(_displayColumnRef)
                Dim value = Me.Variable.Value
                dr.Fields(_displayColumnRef) = value

                SetSelectedRow(dr)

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
            ''' Writes the primary target first and then each secondary target in index order. When
            ''' there is no selected row, or the row lacks a target's column id, that target is
            ''' written with an empty string, so its old value is cleared rather than kept. The flag
            ''' is reset in Finally, so an exception from a write cannot leave it stuck at True.
            ''' </summary>
            Public Sub UpdateReferencedVariablesBySelectedRow()

                Try
                    'Announce we are about to update
                    _isUpdatingReferencedVariables = True

                    Dim listType = DirectCast(Me.Variable.VariableType, ListVariableTypeProxy).VariableType
                    Dim valueTargetDefinition = Me.Variable.Definition.ResolveValueTarget(Me.Variable.Definition.PrimaryTarget)

                    Dim valueColumnId = String.Empty
                    Dim valueColumn = Me.Variable.Definition.PrimaryTarget.Column
                    If valueColumn IsNot Nothing Then valueColumnId = valueColumn.Id

                    Dim value = String.Empty
                    If (_selectedRow IsNot Nothing) AndAlso (_selectedRow.Fields.ContainsKey(valueColumnId)) Then
                        'Note --- We should pay attention to the order the variables are pushed to the generator.

                        value = SelectedRow.Fields(valueColumnId)
                    End If

                    Me.Variable(valueTargetDefinition) = value

                    'All other columns
                    For i = 0 To Me.Variable.Definition.SecondaryTargets.Count - 1

                        Dim targetDefinition = Me.Variable.Definition.SecondaryTargets(i)

                        'NOTE: Handle the resolve in definition class.
                        Dim valueTarget = Me.Variable.Definition.ResolveValueTarget(targetDefinition)

                        Dim targetValue = String.Empty
                        Dim targetValueColumnId = String.Empty
                        Dim targetValueColumn = targetDefinition.Column
                        If targetValueColumn IsNot Nothing Then targetValueColumnId = targetValueColumn.Id

                        If (_selectedRow IsNot Nothing) AndAlso (_selectedRow.Fields.ContainsKey(targetValueColumnId)) Then
                            targetValue = _selectedRow.Fields(targetValueColumnId)
                        End If

                        Me.Variable(valueTarget) = targetValue 'And any custom property variables named after column ID
                    Next
                Finally
                    'Announce that we have finished updating
                    _isUpdatingReferencedVariables = False
                End Try

            End Sub

            Private Function GetListFilter() As Dictionary(Of String, String)
                Return _filters
            End Function
            ''' <summary>
            ''' This is the single dictionary returned by GetListFilter to all three providers.
            ''' </summary>
            Dim _filters As New Dictionary(Of String, String)

            ''' <summary>
            ''' The row built here holds only the display column, keyed by the display column ref.
            ''' Targets are looked up by column id, so only a target whose column id equals that ref
            ''' receives the text. All other targets are cleared by
            ''' UpdateReferencedVariablesBySelectedRow. For example, with display ref "Name" and
            ''' text "Bolt", a target on column "Size" is written with an empty string.
            ''' </summary>
            Public Sub WriteTextValueToSelections(value As String)
                Dim dr = New DataRow(_displayColumnRef)
                dr.Fields(_displayColumnRef) = value
                SelectedRow = dr


            End Sub

            Private _isUpdatingListFilter As Boolean
        End Class
    End Class
End Namespace
