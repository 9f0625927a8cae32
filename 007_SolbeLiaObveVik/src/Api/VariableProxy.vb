' Exposes a variable's value through layered caches and sends each read and write to the cache
' level chosen by a value-source mode. The abstract base resolves its read targets, write targets
' and legacy targets from the definition once, in its constructor, and builds a typed helper for
' the variable's type. Subclasses supply four cache sets (configuration, model, item, item
' reference) drawn from a BomRow, an Item, several selected Items or a DocumentReference. Reads
' walk the read targets in order and take the first one that yields values, while writes go to
' every write target. Subclasses subscribe to cache feeds, raise property-change notifications
' when a feed touches a read target's parameter path, and release those subscriptions on Dispose.
Imports System.ComponentModel
Imports System.ObservableExtensions


Namespace SolbeLia.ObveVik.Api
''' <summary>
''' Subclasses supply the four cache sets and the validation-error handling; every value member here
''' is computed from those sets at call time.
''' </summary>
Public MustInherit Class VariableProxy
    Implements INotifyPropertyChanged
    Implements IDisposable


    ''' <summary>
    ''' The definition the proxy was built for; the target lists below are resolved from it once, in
    ''' the constructor, and are not resolved again afterwards.
    ''' </summary>
    Private _definition As VariableSection
    Private _variableType As VariableTypeProxy
    ''' <summary>
    ''' Targets consulted in order by the getters; for Values and the level-specific getters, the
    ''' first target that yields a value wins.
    ''' </summary>
    Private _readValueFrom As IEnumerable(Of VariableTargetType)
    ''' <summary>
    ''' Targets that every setter writes to, one after another, with the same value.
    ''' </summary>
    Private _writeValueTo As IEnumerable(Of VariableTargetType)
    Private _legacyDatas As IEnumerable(Of VariableTargetType)
    ''' <summary>
    ''' Starts as Decide, in which each target's own value source picks the cache, with an inferred
    ''' fallback when the target names none of the four levels.
    ''' </summary>
    Private _valueSource As VariableValueSource = VariableValueSource.Decide

    ''' <summary>
    ''' The four cache sets are requested again on every read and write rather than stored, so a
    ''' subclass can return sets built from its current state.
    ''' </summary>
    Protected MustOverride ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
    Protected MustOverride ReadOnly Property ModelCaches As IEnumerable(Of Cache)
    Protected MustOverride ReadOnly Property ItemCaches As IEnumerable(Of Cache)
    Protected MustOverride ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)

    ''' <summary>
    ''' Validation errors are kept on the underlying cached variables, not on this proxy, so each
    ''' subclass decides which of those it touches.
    ''' </summary>
    Public MustOverride Sub ClearValidationErrors()
    Public MustOverride Sub AddValidationError(e As ValidationError)

    ''' <summary>
    ''' CreateVariableType runs inside the base constructor, before any subclass constructor body
    ''' has stored its row, item or selections, so a type helper must not read values while it is
    ''' being constructed.
    ''' </summary>
    Protected Sub New(definition As VariableSection)
        _definition = definition
        _readValueFrom = _definition.ResolveValueSources
        _writeValueTo = definition.ResolveValueTargets
        _legacyDatas = definition.ResolveLegacyDatas
        _variableType = CreateVariableType()
    End Sub

    Public ReadOnly Property Definition As VariableSection
        Get
            Return _definition
        End Get
    End Property

    Public ReadOnly Property VariableType As VariableTypeProxy
        Get
            Return _variableType
        End Get
    End Property

    ''' <summary>
    ''' Maps the definition's variable type to its helper with runtime type checks, and the first
    ''' TypeOf that matches wins. Any other type throws InvalidOperationException naming that type,
    ''' which aborts construction of the proxy.
    ''' </summary>
    Private Function CreateVariableType() As VariableTypeProxy
        If TypeOf _definition.VariableType Is TextVariableType Then
            Return New TextVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is ListVariableType Then
            Return New ListVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is ToggleVariableType Then
            Return New ToggleVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is UserVariableType Then
            Return New UserVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is NumberSequenceVariableType Then
            Return New NumberSequenceVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is ColorVariableType Then
            Return New ColorVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is DateVariableType Then
            Return New DateVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is DimensionLinkVariableType Then
            Return New DimensionLinkVariableTypeProxy(Me)
        ElseIf TypeOf _definition.VariableType Is MaterialVariableType Then
            Return New MaterialVariableTypeProxy(Me)
        Else
            Throw New InvalidOperationException("Invalid variable type: " & _definition.VariableType.GetType.ToString)
        End If
    End Function

    Protected ReadOnly Property ReadValueFrom As IEnumerable(Of VariableTargetType)
        Get
            Return _readValueFrom
        End Get
    End Property
    Protected ReadOnly Property WriteValueTo As IEnumerable(Of VariableTargetType)
        Get
            Return _writeValueTo
        End Get
    End Property

    Protected ReadOnly Property LegacyDatas As IEnumerable(Of VariableTargetType)
        Get
            Return _legacyDatas
        End Get
    End Property

    ''' <summary>
    ''' Changing the mode re-routes every read, so the setter raises ValueSource and then all
    ''' value-dependent notifications. Assigning the current mode does nothing.
    ''' </summary>
    Public Property ValueSource As VariableValueSource
        Get
            Return _valueSource
        End Get
        Set(value As VariableValueSource)
            If _valueSource <> value Then
                _valueSource = value
                OnValueSourceChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports which cache level the first matching read target resolves to, using the same routing
    ''' as the getters. In a fixed mode, a target whose source does not match (for example mode
    ''' Model with a Configuration target) lets the loop move on. When no target matches, or there
    ''' are no targets, the result is Model.
    ''' </summary>
    Public ReadOnly Property TopmostValueSource As VariableValueSource
        Get
            For Each targetType In ReadValueFrom
                Select Case ValueSource
                    Case VariableValueSource.Model
                        Select Case targetType.ValueSource
                            Case VariableValueSource.Model, VariableValueSource.Future
                                Return VariableValueSource.Model
                        End Select
                    Case VariableValueSource.Configuration
                        Select Case targetType.ValueSource
                            Case VariableValueSource.Future, VariableValueSource.Configuration
                                Return VariableValueSource.Configuration
                        End Select
                    Case VariableValueSource.Item
                        Select Case targetType.ValueSource
                            Case VariableValueSource.Future, VariableValueSource.Item
                                Return VariableValueSource.Item
                        End Select
                    Case VariableValueSource.Decide
                        Select Case targetType.ValueSource
                            Case VariableValueSource.Model
                                Return VariableValueSource.Model
                            Case VariableValueSource.Configuration
                                Return VariableValueSource.Configuration
                            Case VariableValueSource.Item
                                Return VariableValueSource.Item
                            Case VariableValueSource.ItemReference
                                Return VariableValueSource.ItemReference
                            ' The target names no level, so one is inferred from which caches
                            ' currently hold a value. Example: a temporary-variable target with an
                            ' empty item value and configuration value "A" returns Configuration;
                            ' with both empty it returns Model.
                            Case Else
                                Dim switchValue As String = String.Empty
                                ' Only temporary-variable targets can resolve to the item level;
                                ' any other target goes straight to the configuration check.
                                If TypeOf targetType Is TemporaryVariableVariableTargetType Then
                                    'check to see if we have a temp varaible linked to a item pv value
                                    switchValue = ItemCaches.GetValue(targetType)
                                End If
                                If String.IsNullOrEmpty(switchValue) Then
                                    switchValue = ConfigurationCaches.GetValue(targetType)
                                    If String.IsNullOrEmpty(switchValue) Then
                                        Return VariableValueSource.Model
                                    Else
                                        Return VariableValueSource.Configuration
                                    End If
                                Else
                                    Return VariableValueSource.Item
                                End If
                        End Select
                End Select
            Next
            ' Reached when ReadValueFrom is empty or no target matched the fixed mode.
            Return VariableValueSource.Model
        End Get
    End Property

    ''' <summary>
    ''' Overridable hook; overrides should call this base so listeners still learn that the routed
    ''' value may have changed.
    ''' </summary>
    Protected Overridable Sub OnValueSourceChanged()
        OnPropertyChanged(New PropertyChangedEventArgs("ValueSource"))
        NotifyValueChanged()
    End Sub

    ''' <summary>
    ''' True when any read target has changes at any of the four cache levels. Or is used rather
    ''' than OrElse, so every cache set is queried for every target, even after a hit.
    ''' </summary>
    Public ReadOnly Property HasChanges As Boolean
        Get
            Dim result As Boolean
            For Each targetType In ReadValueFrom
                result = result Or ModelCaches.HasChanges(targetType)
                result = result Or ConfigurationCaches.HasChanges(targetType)
                result = result Or ItemCaches.HasChanges(targetType)
                result = result Or ItemReferenceCaches.HasChanges(targetType)
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Default indexer that reads and writes one target's value under the current mode. The getter
    ''' returns the first of that target's values, or an empty string when there are none.
    ''' </summary>
    Default Public Property VariableTargetValue(variableTarget As VariableTargetType) As String
        Get
            Dim values = VariableSourceValues(variableTarget)
            If values.Count > 0 Then
                Return values.First
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' Fixed modes write only targets whose own source is that level or Future; any other
            ' target is skipped without error. Example: mode Item with a Model target writes
            ' nothing.
            Select Case ValueSource
                Case VariableValueSource.Model
                    Select Case variableTarget.ValueSource
                        Case VariableValueSource.Model, VariableValueSource.Future
                            ModelCaches.SetValue(variableTarget, value)
                    End Select
                Case VariableValueSource.Configuration
                    Select Case variableTarget.ValueSource
                        Case VariableValueSource.Configuration, VariableValueSource.Future
                            ConfigurationCaches.SetValue(variableTarget, value)
                    End Select
                Case VariableValueSource.Item
                    Select Case variableTarget.ValueSource
                        Case VariableValueSource.Item, VariableValueSource.Future
                            ItemCaches.SetValue(variableTarget, value)
                    End Select
                Case VariableValueSource.ItemReference
                    Select Case variableTarget.ValueSource
                        Case VariableValueSource.ItemReference, VariableValueSource.Future
                            ItemReferenceCaches.SetValue(variableTarget, value)
                    End Select
                ' Decide writes to the level the target names. When it names none, the destination
                ' is chosen from where a value already exists, with the same precedence as the
                ' read path in VariableSourceValues, so the written value is read back from that
                ' level.
                Case VariableValueSource.Decide
                    Select Case variableTarget.ValueSource
                        Case VariableValueSource.Model
                            ModelCaches.SetValue(variableTarget, value)
                        Case VariableValueSource.Configuration
                            ConfigurationCaches.SetValue(variableTarget, value)
                        Case VariableValueSource.Item
                            ItemCaches.SetValue(variableTarget, value)
                        Case VariableValueSource.ItemReference
                            ItemReferenceCaches.SetValue(variableTarget, value)
                        Case Else
                            'We don't know where to write this too, so lets decide for ourselves
                            Dim switchValue As String = String.Empty
                            ' Item-reference caches come first: if they already hold a value, the
                            ' write goes there and Exit Select leaves the whole Decide branch, so
                            ' no lower level is touched.
                            If TypeOf variableTarget Is TemporaryVariableVariableTargetType Then
                                'check to see if we have a temp varaible linked to a item pv value
                                switchValue = ItemReferenceCaches.GetValue(variableTarget)
                                If String.IsNullOrEmpty(switchValue) Then
                                    switchValue = ItemCaches.GetValue(variableTarget)
                                Else
                                    ItemReferenceCaches.SetValue(variableTarget, value)
                                    Exit Select
                                End If
                            End If
                            ' Non-temporary targets arrive here with switchValue still empty, so
                            ' the write goes to configuration when it already holds a value and to
                            ' the model otherwise. Example: with configuration empty, the model
                            ' receives the value and later reads also fall through to the model.
                            If String.IsNullOrEmpty(switchValue) Then
                                switchValue = ConfigurationCaches.GetValue(variableTarget)
                                If String.IsNullOrEmpty(switchValue) Then
                                    'Write it to the model
                                    ModelCaches.SetValue(variableTarget, value)
                                Else
                                    'Write it to the configuration
                                    ConfigurationCaches.SetValue(variableTarget, value)
                                End If
                            Else
                                'Write it to the item
                                ItemCaches.SetValue(variableTarget, value)
                            End If

                    End Select

            End Select
        End Set
    End Property

    ''' <summary>
    ''' Returns the values of the first read target that yields any, or an empty array when none
    ''' does. Later targets act only as fallbacks; their values are never added to the result.
    ''' </summary>
    Public ReadOnly Property Values As IEnumerable(Of String)
        Get
            For Each variableTarget In ReadValueFrom
                Dim sourceValues = VariableSourceValues(variableTarget)
                If sourceValues.Count > 0 Then Return sourceValues
            Next
            Return {}
        End Get
    End Property

    ''' <summary>
    ''' Reads one target under the current mode. A fixed mode reads only a target whose source is
    ''' that level or Future; otherwise the Select falls through to the final empty array. Decide
    ''' reads the named level. For an unnamed level it tries item reference, then item
    ''' (temporary-variable targets only), then configuration, then model, and stops at the first
    ''' level that returns any values.
    ''' </summary>
    Public ReadOnly Property VariableSourceValues(variableSource As VariableTargetType) As IEnumerable(Of String)
        Get
            Select Case ValueSource
                Case VariableValueSource.Model
                    Select Case variableSource.ValueSource
                        Case VariableValueSource.Model, VariableValueSource.Future
                            Return ModelCaches.GetValues(variableSource)
                    End Select
                Case VariableValueSource.Configuration
                    Select Case variableSource.ValueSource
                        Case VariableValueSource.Configuration, VariableValueSource.Future
                            Return ConfigurationCaches.GetValues(variableSource)
                    End Select
                Case VariableValueSource.Item
                    Select Case variableSource.ValueSource
                        Case VariableValueSource.Item, VariableValueSource.Future
                            Return ItemCaches.GetValues(variableSource)
                    End Select
                Case VariableValueSource.ItemReference
                    Select Case variableSource.ValueSource
                        Case VariableValueSource.ItemReference, VariableValueSource.Future
                            Return ItemReferenceCaches.GetValues(variableSource)
                    End Select
                Case VariableValueSource.Decide
                    Select Case variableSource.ValueSource
                        Case VariableValueSource.Model
                            Return ModelCaches.GetValues(variableSource)
                        Case VariableValueSource.Configuration
                            Return ConfigurationCaches.GetValues(variableSource)
                        Case VariableValueSource.Item
                            Return ItemCaches.GetValues(variableSource)
                        Case VariableValueSource.ItemReference
                            Return ItemReferenceCaches.GetValues(variableSource)
                        Case Else
                            'We don't know where to read this from, so lets decide for ourselves
                            Dim result As IEnumerable(Of String) = {}

                            If TypeOf variableSource Is TemporaryVariableVariableTargetType Then
                                'check to see if we have a temp varaible linked to a item pv value

                                result = ItemReferenceCaches.GetValues(variableSource)

                                If result.Count = 0 Then
                                    'No value was found in the item reference cache, so lets check the item cache
                                    result = ItemCaches.GetValues(variableSource)
                                End If
                            End If

                            If result.Count = 0 Then
                                'No value was found in the previous check, so grab the value from the configuration cache
                                result = ConfigurationCaches.GetValues(variableSource)
                                'If we get nothing from the config, fall back to the model
                                If result.Count = 0 Then
                                    Return ModelCaches.GetValues(variableSource)
                                Else
                                    Return result
                                End If
                            Else
                                Return result
                            End If

                    End Select
            End Select
            ' Reached when a fixed mode did not match the target's source.
            Return {}
        End Get
    End Property

    ''' <summary>
    ''' Single-value view: the getter returns the only value when Values has exactly one entry and
    ''' an empty string otherwise, so callers see zero values and several values the same way.
    ''' </summary>
    Public Property Value As String
        Get
            If Values.Count = 1 Then
                Return Values.First
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' Writes to every write target through the indexer, so the current mode decides each
            ' destination. No change notification is raised here.
            For Each variableTarget In WriteValueTo
                VariableTargetValue(variableTarget) = value
            Next
        End Set
    End Property

    ''' <summary>
    ''' Raises every property whose result depends on cache contents. It is called on mode changes
    ''' and when a subscribed feed touches a read target.
    ''' </summary>
    Public Overridable Sub NotifyValueChanged()
        OnPropertyChanged(New PropertyChangedEventArgs("Value"))
        OnPropertyChanged(New PropertyChangedEventArgs("HasChanges"))
        OnPropertyChanged(New PropertyChangedEventArgs("Values"))
        OnPropertyChanged(New PropertyChangedEventArgs("TopmostValueSource"))
    End Sub

    ''' <summary>
    ''' The level-specific properties from here on ignore ValueSource. Each getter returns the first
    ''' non-empty value across the read targets in order, and each setter writes the same value to
    ''' every write target at that one level. None of them raises change notifications itself.
    ''' </summary>
    Public Property ConfigurationSpecificValue As String
        Get
            For Each variableTarget In ReadValueFrom
                Dim cachedValue = ConfigurationCaches.GetValue(variableTarget)
                If Not String.IsNullOrEmpty(cachedValue) Then Return cachedValue
            Next
            Return String.Empty
        End Get
        Set(value As String)
            For Each variableTarget In WriteValueTo
                ConfigurationCaches.SetValue(variableTarget, value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ConfigurationSpecificValue, applied to the model caches.
    ''' </summary>
    Public Property ModelValue As String
        Get
            For Each variableTarget In ReadValueFrom
                Dim cachedValue = ModelCaches.GetValue(variableTarget)
                If Not String.IsNullOrEmpty(cachedValue) Then Return cachedValue
            Next
            Return String.Empty
        End Get
        Set(value As String)
            For Each variableTarget In WriteValueTo
                ModelCaches.SetValue(variableTarget, value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Same pattern, applied to the item caches, which are empty for a plain BomRow proxy.
    ''' </summary>
    Public Property ItemValue As String
        Get
            For Each variableTarget In ReadValueFrom
                Dim cachedValue = ItemCaches.GetValue(variableTarget)
                If Not String.IsNullOrEmpty(cachedValue) Then Return cachedValue
            Next
            Return String.Empty
        End Get
        Set(value As String)
            For Each variableTarget In WriteValueTo
                ItemCaches.SetValue(variableTarget, value)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Same pattern, applied to the item-reference caches.
    ''' </summary>
    Public Property ItemReferenceValue As String
        Get
            For Each variableTarget In ReadValueFrom
                Dim cachedValue = ItemReferenceCaches.GetValue(variableTarget)
                If Not String.IsNullOrEmpty(cachedValue) Then Return cachedValue
            Next
            Return String.Empty
        End Get
        Set(value As String)
            For Each variableTarget In WriteValueTo
                ItemReferenceCaches.SetValue(variableTarget, value)
            Next
        End Set
    End Property

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Every notification in the class goes through this method, so an override can intercept or
    ''' add to them.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Handler for the feed subscriptions that subclasses create. It compares the changed cache
    ''' item's Id with each read target's ParameterPath and raises the value notifications once, on
    ''' the first match; feeds for other parameters are ignored.
    ''' </summary>
    Protected Overridable Sub HandleCacheItemFeed(feed As CacheItemValueChangedFeed)
        For Each variableTarget In _readValueFrom
            If feed.CacheItem.Id = variableTarget.ParameterPath Then
                NotifyValueChanged()
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Subclass overrides release their own subscriptions and then call this method, which marks
    ''' the instance as disposed.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' Proxy for a variable on a BomRow. Model values come from the row's referenced document,
''' configuration values come from its referenced configuration when there is one, and there are no
''' item-level caches. It subscribes to the row's feed at construction and unsubscribes on Dispose.
''' </summary>
Public Class BomrowVariableProxy
    Inherits VariableProxy

    Friend Sub New(row As BomRow, definition As VariableSection)
        MyBase.New(definition)
        _bomRow = row
        ' This subscription keeps bound views current: each feed entry that matches a read target
        ' raises the value notifications.
        _bomrowSubscription = _bomRow.Subscribe(AddressOf Me.HandleCacheItemFeed)
    End Sub

    Private _bomrowSubscription As IDisposable
    Private _bomRow As BomRow

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The check and the reset to Nothing make a repeated Dispose call skip the unsubscribe.
        If disposing AndAlso _bomrowSubscription IsNot Nothing Then
            _bomrowSubscription.Dispose()
            _bomrowSubscription = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Errors are read from the cached Variable keyed by the definition Id. Without a
    ''' configuration, that is the document's variable; otherwise it is the configuration's, unless
    ''' its Value is empty, in which case the document's is used.
    ''' </summary>
    Public ReadOnly Property ValidationErrors As List(Of ValidationError)
        Get
            If _bomRow.ReferencedConfiguration Is Nothing Then
                Return DirectCast(_bomRow.ReferencedDocument.Cache(Me.Definition.Id), Variable).ValidationErrors
            Else
                Dim result As Variable = _bomRow.ReferencedConfiguration.Cache(Me.Definition.Id)
                If String.IsNullOrEmpty(result.Value) Then result = _bomRow.ReferencedDocument.Cache(Me.Definition.Id)
                Return result.ValidationErrors
            End If
        End Get
    End Property
    ''' <summary>
    ''' Records the error on both levels: on the configuration variable when a configuration is
    ''' referenced, and on the document variable in every case, so ValidationErrors finds it
    ''' whichever level it picks.
    ''' </summary>
    Public Overrides Sub AddValidationError(e As ValidationError)
        If _bomRow.ReferencedConfiguration IsNot Nothing Then
            Dim result As Variable = _bomRow.ReferencedConfiguration.Cache(Me.Definition.Id)
            result.ValidationErrors.Add(e)
        End If
        Dim modelResult As Variable = _bomRow.ReferencedDocument.Cache(Me.Definition.Id)
        modelResult.ValidationErrors.Add(e)
    End Sub
    ''' <summary>
    ''' Clears the same one or two lists that AddValidationError fills.
    ''' </summary>
    Public Overrides Sub ClearValidationErrors()
        If _bomRow.ReferencedConfiguration IsNot Nothing Then
            Dim result As Variable = _bomRow.ReferencedConfiguration.Cache(Me.Definition.Id)
            result.ValidationErrors.Clear()
        End If
        Dim modelResult As Variable = _bomRow.ReferencedDocument.Cache(Me.Definition.Id)
        modelResult.ValidationErrors.Clear()
    End Sub

    ''' <summary>
    ''' Without a referenced configuration, this returns an empty set rather than Nothing.
    ''' </summary>
    Protected Overrides ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
        Get
            If _bomRow.ReferencedConfiguration Is Nothing Then Return {}
            Return {_bomRow.ReferencedConfiguration.Cache}
        End Get
    End Property

    Protected Overrides ReadOnly Property ModelCaches As IEnumerable(Of Cache)
        Get
            Return {_bomRow.ReferencedDocument.Cache}
        End Get
    End Property

    ''' <summary>
    ''' A BomRow proxy has no item level; ItemVariableProxy overrides this property and the next one
    ''' to supply it.
    ''' </summary>
    Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Get
            Return {}
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Get
            Return {}
        End Get
    End Property
End Class

''' <summary>
''' Proxy for one variable across several selected items at once. Each cache set holds one cache per
''' selection, and validation errors are forwarded to each item's own proxy.
''' </summary>
Public Class MultiSelectionVariableProxy
    Inherits VariableProxy

    Friend Sub New(selections As IEnumerable(Of Item), definition As VariableSection)
        MyBase.New(definition)
        _selections = selections
        ' Subscribes to the initial selections and raises the value notifications.
        NotifySelectionsChanged()
    End Sub
    ''' <summary>
    ''' One feed subscription per selected item, rebuilt by NotifySelectionsChanged.
    ''' </summary>
    Private _subscriptions As List(Of IDisposable) = New List(Of IDisposable)
    ''' <summary>
    ''' Held by reference and enumerated again on every cache query, so the cache sets follow the
    ''' enumerable's current content. The subscriptions do not follow it until
    ''' NotifySelectionsChanged is called.
    ''' </summary>
    Private _selections As IEnumerable(Of Item)

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            For Each singleSubscription In _subscriptions
                singleSubscription.Dispose()
            Next
            _subscriptions.Clear()
        End If
        MyBase.Dispose(disposing)
    End Sub
    ''' <summary>
    ''' Call this after the selection set changes. It disposes every old subscription, subscribes to
    ''' each current item using a ToArray snapshot, and then raises the value notifications so
    ''' bindings re-read the combined values.
    ''' </summary>
    Public Sub NotifySelectionsChanged()
        For Each singleSubscription In _subscriptions
            singleSubscription.Dispose()
        Next
        _subscriptions.Clear()
        For Each singleItem In _selections.ToArray
            _subscriptions.Add(singleItem.Subscribe(AddressOf Me.HandleCacheItemFeed))
        Next
        Me.NotifyValueChanged()

    End Sub

    ''' <summary>
    ''' Forwards the error to each selected item's proxy for this definition Id.
    ''' </summary>
    Public Overrides Sub AddValidationError(e As ValidationError)
        For Each singleItem In _selections
            Dim myProxy = singleItem.Variable(Me.Definition.Id)
            myProxy.AddValidationError(e)
        Next
    End Sub

    Public Overrides Sub ClearValidationErrors()
        For Each singleItem In _selections
            Dim myProxy = singleItem.Variable(Me.Definition.Id)
            myProxy.ClearValidationErrors()
        Next
    End Sub

    ''' <summary>
    ''' Selections whose row has no referenced configuration are filtered out, so this set can be
    ''' shorter than the selection list, or empty.
    ''' </summary>
    Protected Overrides ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
        Get
            Return _selections.Where(Function(s) s.BomRow.ReferencedConfiguration IsNot Nothing).Select(Function(s) s.BomRow.ReferencedConfiguration.Cache)
        End Get
    End Property

    Protected Overrides ReadOnly Property ModelCaches As IEnumerable(Of Cache)
        Get
            Return _selections.Select(Function(s) s.BomRow.ReferencedDocument.Cache)
        End Get
    End Property

    ''' <summary>
    ''' The item level draws from ReferencedItemCache and the item-reference level from ItemCache,
    ''' the same pairing ItemVariableProxy uses.
    ''' </summary>
    Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Get
            Return _selections.Select(Function(s) s.ReferencedItemCache)
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Get
            Return _selections.Select(Function(s) s.ItemCache)
        End Get
    End Property
End Class

''' <summary>
''' Proxy over a DocumentReference. Validation errors are kept on the reference's own cached
''' variable and, when there is one, on its parent reference's variable.
''' </summary>
Public Class DocumentReferenceVariableProxy
    Inherits VariableProxy

    Friend Sub New(reference As DocumentReference, definition As VariableSection)
        MyBase.New(definition)
        _reference = reference
    End Sub
    Private _reference As DocumentReference

    ''' <summary>
    ''' With no referenced configuration, errors come from the reference's own variable. Otherwise
    ''' they come from that variable unless its Value is empty, in which case the parent reference's
    ''' variable is used.
    ''' </summary>
    Public ReadOnly Property ValidationErrors As List(Of ValidationError)
        Get
            If _reference.ReferencedConfiguration Is Nothing Then
                Return DirectCast(_reference.Cache(Me.Definition.Id), Variable).ValidationErrors
            Else
                Dim result As Variable = _reference.Cache(Me.Definition.Id)
                If String.IsNullOrEmpty(result.Value) Then result = _reference.ParentReference.Cache(Me.Definition.Id)
                Return result.ValidationErrors
            End If
        End Get
    End Property

    ''' <summary>
    ''' Adds the error to the parent reference's variable when a parent exists, and to the
    ''' reference's own variable in every case.
    ''' </summary>
    Public Overrides Sub AddValidationError(e As ValidationError)
        If _reference.ParentReference IsNot Nothing Then
            Dim result As Variable = _reference.ParentReference.Cache(Me.Definition.Id)
            result.ValidationErrors.Add(e)
        End If
        Dim modelResult As Variable = _reference.Cache(Me.Definition.Id)
        modelResult.ValidationErrors.Add(e)
    End Sub

    ''' <summary>
    ''' Clears the same lists that AddValidationError fills.
    ''' </summary>
    Public Overrides Sub ClearValidationErrors()
        If _reference.ParentReference IsNot Nothing Then
            Dim result As Variable = _reference.ParentReference.Cache(Me.Definition.Id)
            result.ValidationErrors.Clear()
        End If
        Dim modelResult As Variable = _reference.Cache(Me.Definition.Id)
        modelResult.ValidationErrors.Clear()
    End Sub

    Protected Overrides ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Protected Overrides ReadOnly Property ModelCaches As IEnumerable(Of Cache)
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Get
            Throw New NotImplementedException()
        End Get
    End Property
End Class

''' <summary>
''' Item-level proxy built on its item's BomRow. It keeps the row's model and configuration caches
''' and the row subscription, adds a subscription to the item's own feed, and supplies the item and
''' item-reference caches that the row proxy leaves empty.
''' </summary>
Public Class ItemVariableProxy
    Inherits BomrowVariableProxy
    Friend Sub New(item As Item, definition As VariableSection)
        ' The base constructor subscribes to the row before this body subscribes to the item, so
        ' feed entries from either source can raise notifications.
        MyBase.New(item.BomRow, definition)
        _item = item
        _itemSubscription = _item.Subscribe(AddressOf Me.HandleCacheItemFeed)

    End Sub

    Private _itemSubscription As IDisposable
    Private _item As Item

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Releases the item subscription first; the base call then releases the row subscription.
        If disposing AndAlso _itemSubscription IsNot Nothing Then
            _itemSubscription.Dispose()
            _itemSubscription = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides ReadOnly Property ItemCaches As IEnumerable(Of Cache)
        Get
            Return {_item.ReferencedItemCache}
        End Get
    End Property

    Protected Overrides ReadOnly Property ItemReferenceCaches As IEnumerable(Of Cache)
        Get
            Return {_item.ItemCache}
        End Get
    End Property
End Class

''' <summary>
''' Base for the typed helpers that CreateVariableType builds. Each helper holds the proxy that
''' created it and works through that proxy's public value members.
''' </summary>
Public MustInherit Class VariableTypeProxy
    Protected Sub New(variable As VariableProxy)
        _variable = variable
    End Sub
    Private _variable As VariableProxy
    Public ReadOnly Property Variable As VariableProxy
        Get
            Return _variable
        End Get
    End Property
End Class

Public Class TextVariableTypeProxy
    Inherits VariableTypeProxy
    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)

    End Sub
End Class

Public Class ToggleVariableTypeProxy
    Inherits VariableTypeProxy
    Friend Sub New(variable As VariableProxy)
        MyBase.New(variable)

    End Sub

    ''' <summary>
    ''' Returns the definition's type as ToggleVariableType; this helper is created only after that
    ''' type check succeeded in CreateVariableType.
    ''' </summary>
    Public ReadOnly Property ToggleType As ToggleVariableType
        Get
            Return Me.Variable.Definition.VariableType
        End Get
    End Property

    ''' <summary>
    ''' Maps the text value to three states: empty text gives Nothing, text equal to TrueValue
    ''' ignoring case gives True, and any other text gives False. Example: with TrueValue "Yes",
    ''' stored "YES" gives True, while stored "No" or "x" gives False.
    ''' </summary>
    Public Property Value As Boolean?
        Get
            Dim textValue As String = Me.Variable.Value
            If String.IsNullOrEmpty(textValue) Then Return Nothing
            Return ((textValue.ToUpper = Me.ToggleType.TrueValue.ToUpper))
        End Get
        Set(value As Boolean?)
            ' Nothing clears the value, True writes TrueValue and False writes FalseValue. Each
            ' write goes through Variable.Value, so the proxy's current mode picks the destination
            ' caches.
            If Not value.HasValue Then
                Me.Variable.Value = String.Empty
            Else
                Dim b As Boolean? = value = True
                If b Then
                    Me.Variable.Value = Me.ToggleType.TrueValue
                Else
                    Me.Variable.Value = Me.ToggleType.FalseValue
                End If
            End If
        End Set
    End Property
End Class
End Namespace
