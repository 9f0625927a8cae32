' Variable proxies that expose a named variable backed by a BOM row, an item, or both, each
' choosing which caches and variable sources serve lookups. Every proxy subscribes to the feed
' streams of its row and/or item and routes their feeds into HandleCacheItemFeed. The assignment
' subclasses take their value from an AssignVariableValueSection by copying a source variable, by
' keeping a local override, by evaluating a compiled expression, or by a table lookup. Each
' Dispose override calls its base first and then releases its own references and subscriptions.
Imports System.Xml.Serialization

Imports SolbeLia.Library
Imports SolbeLia.Cad
Imports System.Reactive.Disposables
Imports System.Globalization
Imports Section = SolbeLia.ObveVik.VariableSection
Imports System.Reactive.Linq

Namespace SolbeLia.ObveVik

''' <summary>
''' Proxy for a variable read from a BOM row. The row may be Nothing, in which case no subscription
''' is made and the cache properties return empty sequences.
''' </summary>
Public Class BomrowVariableProxy : Inherits VariableProxy

    Private _bomRow As BomRow
    ''' <summary>
    ''' Feed subscription on the row. It is kept so that Dispose can stop HandleCacheItemFeed from
    ''' receiving row feeds.
    ''' </summary>
    Private _bomrowSubscription As IDisposable

    Friend Sub New(row As BomRow, definition As VariableSection, initialValue As String)
        MyBase.New(definition, initialValue)
        _bomRow = row
        If _bomRow IsNot Nothing Then
            _bomrowSubscription = _bomRow _
                .Subscribe(Of SolbeLia.Library.FeedBase)(AddressOf HandleCacheItemFeed)
        End If
    End Sub

    Public Overrides ReadOnly Property ProxySource As IVariableSource
        Get
            Return _bomRow
        End Get
    End Property

    Protected Overrides ReadOnly Property GlobalCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then Return {}
            Return {_bomRow.GlobalCache}
        End Get
    End Property


    Public Overrides ReadOnly Property VariableSources As IEnumerable(Of IVariableSource)
        Get
            Return {_bomRow}
        End Get
    End Property

    Protected Overrides ReadOnly Property ConfigurationCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then Return {}
            ' A row without a configuration cache yields an empty sequence instead of a sequence
            ' holding Nothing.
            Return {_bomRow.ConfigurationCache}.Except({Nothing})
        End Get
    End Property

    Protected Overrides ReadOnly Property ModelCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then Return {}
            Return {_bomRow.ModelCache}
        End Get
    End Property

    Protected Overrides ReadOnly Property AllConfigurationsCaches As IEnumerable(Of Cache)
        Get
            If _bomRow Is Nothing Then Return {}
            Return _bomRow.AllConfigurationsCaches
        End Get
    End Property

    ''' <summary>
    ''' A row-only proxy has no item, so both item-related cache sets are empty. ItemVariableProxy
    ''' overrides them.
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

    ''' <summary>
    ''' The subscription is disposed after the row reference is dropped, so no further feeds reach
    ''' this proxy.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._bomRow = Nothing

        If _bomrowSubscription IsNot Nothing Then
            _bomrowSubscription.Dispose()
            _bomrowSubscription = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Goes through ProxySource, so an item subclass checks the item rather than the row.
    ''' </summary>
    Public Overrides ReadOnly Property Exists As Boolean
        Get
            Return ProxySource.HasVariable(Me.Definition.Id)
        End Get
    End Property

End Class

''' <summary>
''' Proxy for a variable on an item. It keeps the row plumbing of its base for item.BomRow and adds
''' a second feed subscription on the item itself.
''' </summary>
Public Class ItemVariableProxy : Inherits BomrowVariableProxy

    Private _itemSubscription As IDisposable

    Friend Sub New(item As Item, definition As VariableSection, initialValue As String)
        ' item.BomRow may be Nothing; the base then skips its row subscription.
        MyBase.New(item.BomRow, definition, initialValue)
        _item = item
        ' Both row and item feeds arrive at the same HandleCacheItemFeed.
        _itemSubscription = _item.Subscribe(Of SolbeLia.Library.FeedBase)(AddressOf HandleCacheItemFeed)
    End Sub

    Public ReadOnly Property Item As Item

    Public Overrides ReadOnly Property ProxySource As IVariableSource
        Get
            Return _item
        End Get
    End Property

    ''' <summary>
    ''' Global values come from the application's cache, reached through the item's mode, rather
    ''' than from the row.
    ''' </summary>
    Protected Overrides ReadOnly Property GlobalCaches As IEnumerable(Of Cache)
        Get
            Return {_item.Mode.Application.GlobalCache}
        End Get
    End Property

    ''' <summary>
    ''' ItemCaches draws on the item's ReferencedItemCache, while ItemReferenceCaches draws on its
    ''' ItemCache.
    ''' </summary>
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

    ''' <summary>
    ''' Sources are ordered row first, then item. For example, an item with no BomRow but with an
    ''' InternalBomRow yields {InternalBomRow, item}, and with neither it yields just {item}.
    ''' </summary>
    Public Overrides ReadOnly Property VariableSources As IEnumerable(Of IVariableSource)
        Get
            If _item.BomRow Is Nothing Then
                If _item.InternalBomRow Is Nothing Then
                    Return {_item}
                Else
                    Return {_item.InternalBomRow, _item}
                End If
            Else
                Return {_item.BomRow, _item}
            End If
        End Get
    End Property

    ''' <summary>
    ''' Runs the base Dispose first, which releases the row subscription, then releases the item
    ''' subscription.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._item = Nothing
        If _itemSubscription IsNot Nothing Then
            _itemSubscription.Dispose()
            _itemSubscription = Nothing
        End If
    End Sub

End Class

''' <summary>
''' Proxy whose value is copied from the definition's SourceVariable, read from an explicitly given
''' row and falling back to the item. Value changes are pushed on to the definition's primary
''' target.
''' </summary>
Public Class AssignmentVariableProxy : Inherits ItemVariableProxy


    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow, initialValue As String)
        MyBase.New(item, definition.Variable, initialValue)
        ' This row is held in its own private field, separate from the row its base tracks
        ' (item.BomRow), and gets its own subscription.
        _bomRow = bomRow
        _definition = definition
        _bomRowSubscription = bomRow.Subscribe(Of SolbeLia.Library.FeedBase)(AddressOf HandleCacheItemFeed)

        ' When no source variable is defined, _bomrowVariable stays Nothing, so no PropertyChanged
        ' events are handled and Value reads return an empty string.
        If definition.SourceVariable Is Nothing Then
            Log.TraceInformation("Source variable is empty.")
        Else
            _bomrowVariable = bomRow.Variable(definition.SourceVariable.Id)
        End If
    End Sub

    ''' <summary>
    ''' Captured once at construction. Because it is declared WithEvents, setting it to Nothing in
    ''' Dispose also detaches the PropertyChanged handler.
    ''' </summary>
    Private WithEvents _bomrowVariable As VariableProxy
    ''' <summary>
    ''' Re-entrancy guard. While NotifyValueChanged runs from a feed, any further feed that arrives
    ''' synchronously is ignored entirely.
    ''' </summary>
    Private _isHandingCacheItemFeed As Boolean = False

    Protected ReadOnly Property AssignmentDefinition As SolbeLia.ObveVik.AssignVariableValueSection
        Get
            Return _definition
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._bomRow = Nothing
        Me._bomrowVariable = Nothing
        Me._definition = Nothing
        If _bomRowSubscription IsNot Nothing Then
            _bomRowSubscription.Dispose()
            _bomRowSubscription = Nothing
        End If
    End Sub

    Protected Overrides Sub HandleCacheItemFeed(feed As SolbeLia.Library.FeedBase)

        If _isHandingCacheItemFeed Then Return
        MyBase.HandleCacheItemFeed(feed)
        If TypeOf (feed) Is CacheItemValueChangedFeed Then
            Dim itemId = DirectCast(feed, CacheItemValueChangedFeed).CacheItem.Id
            ' Only value changes of cache items listed in AffectingCacheItemIds reset the initial
            ' value and re-notify; every other feed gets only the base handling.
            If _definition.AffectingCacheItemIds.Contains(itemId) Then
                ResetInitialValue()
                Try
                    _isHandingCacheItemFeed = True
                    NotifyValueChanged()
                Finally
                    _isHandingCacheItemFeed = False
                End Try
            End If
        End If
    End Sub

    Private _bomRow As BomRow
    Private _definition As AssignVariableValueSection

    ''' <summary>
    ''' After the base notification, the current value is written through the default property for
    ''' the definition's PrimaryTarget, when one is set. This is why the feed handler guards against
    ''' re-entry.
    ''' </summary>
    Public Overrides Sub NotifyValueChanged()
        MyBase.NotifyValueChanged()
        Dim currentValue = Me.Value
        Dim target = Definition.PrimaryTarget
        If target IsNot Nothing Then
            Me(target) = currentValue
        End If
    End Sub

    ''' <summary>
    ''' Re-raises a value change whenever the captured source variable reports a change to its Value
    ''' property. Other property names are ignored.
    ''' </summary>
    Private Sub _bomrowVariable_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _bomrowVariable.PropertyChanged

        If e.PropertyName = "Value" Then
            NotifyValueChanged()
        End If
    End Sub

    Private _bomRowSubscription As IDisposable

    Public Overrides Property Value As String
        Get
            ' A non-Nothing InitialValue takes precedence over the source variable.
            If InitialValue IsNot Nothing Then Return InitialValue
            Using New TraceCategory()
                ' Reads prefer the row's variable and fall back to the item's, as the setter
                ' below does. An empty string is returned when neither has the variable.
                If _definition.SourceVariable Is Nothing Then Return String.Empty
                Dim variable = _bomRow.Variable(_definition.SourceVariable.Id)
                If variable Is Nothing Then variable = Me.Item(_definition.SourceVariable.Id)
                If variable Is Nothing Then Return String.Empty
                Return variable.Value
            End Using
        End Get
        Set(value As String)
            Using New TraceCategory()
                ' Writes go to the row's variable first and to the item's only when the row has
                ' none, so the getter reads back what was written.
                If _definition.SourceVariable Is Nothing Then Return
                Dim variable = _bomRow.Variable(_definition.SourceVariable.Id)
                If variable Is Nothing Then variable = Me.Item(_definition.SourceVariable.Id)
                If variable Is Nothing Then Return
                variable.Value = value
            End Using
        End Set
    End Property

End Class

''' <summary>
''' Like AssignmentVariableProxy, reads come from the source variable on the given row, falling back
''' to the item. Writes never reach the source, however: they are stored locally, and from then on
''' they replace the source value.
''' </summary>
Public Class ReadonlyAssignmentVariableProxy : Inherits ItemVariableProxy

    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow, initialValue As String)
        MyBase.New(item, definition.Variable, initialValue)
        _bomRow = bomRow
        _definition = definition
        _bomRowSubscription = bomRow.Subscribe(Of SolbeLia.Library.FeedBase)(AddressOf HandleCacheItemFeed)

        If definition.SourceVariable Is Nothing Then
            Log.TraceInformation("Source variable is empty.")
        Else
            _bomrowVariable = bomRow.Variable(definition.SourceVariable.Id)
        End If
    End Sub

    ''' <summary>
    ''' Captured once at construction and detached in Dispose. A Value change on it re-raises
    ''' NotifyValueChanged, which this class does not override, so nothing is pushed to a primary
    ''' target.
    ''' </summary>
    Private WithEvents _bomrowVariable As SolbeLia.ObveVik.VariableProxy

    Protected ReadOnly Property AssignmentDefinition As SolbeLia.ObveVik.AssignVariableValueSection
        Get
            Return _definition
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me._bomRow = Nothing
        Me._bomrowVariable = Nothing
        Me._definition = Nothing
        If _bomRowSubscription IsNot Nothing Then
            _bomRowSubscription.Dispose()
            _bomRowSubscription = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only the base handling applies. There is no affecting-item filter and no re-entrancy guard
    ''' here.
    ''' </summary>
    Protected Overrides Sub HandleCacheItemFeed(feed As SolbeLia.Library.FeedBase)
        MyBase.HandleCacheItemFeed(feed)
    End Sub

    Private _bomRow As BomRow
    Private _hasBeenSet As Boolean = False
    Private _definition As AssignVariableValueSection

    Private Sub _bomrowVariable_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _bomrowVariable.PropertyChanged

        If e.PropertyName = "Value" Then
            NotifyValueChanged()
        End If
    End Sub

    Private _bomRowSubscription As IDisposable

    Public Overrides Property Value As String
        Get
            Using New TraceCategory()
                ' Unlike the assignment proxy, InitialValue is not consulted. Once a value has
                ' been set, the locally stored value is returned instead of the source variable's.
                If _hasBeenSet Then Return MyBase.GetValue()
                If _definition.SourceVariable Is Nothing Then Return String.Empty
                Dim variable = _bomRow.Variable(_definition.SourceVariable.Id)
                If variable Is Nothing Then variable = Me.Item(_definition.SourceVariable.Id)
                If variable Is Nothing Then Return String.Empty
                Return variable.Value
            End Using
        End Get
        Set(value As String)
            Using New TraceCategory()
                ' The flag is set before storing, so every later read returns the stored value.
                _hasBeenSet = True
                SetValue(value)
            End Using
        End Set
    End Property
End Class

''' <summary>
''' Assignment proxy whose value is computed by a delegate compiled from the definition at
''' construction, until a value is explicitly set.
''' </summary>
Public Class ExpressionVariableProxy : Inherits AssignmentVariableProxy

    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomRow As BomRow, initialValue As String)
        MyBase.New(item, definition, bomRow, initialValue)
        ' Runs after the base constructor, so AssignmentDefinition is already available.
        CompileExpression()
    End Sub


    Private Sub CompileExpression()
        _delegate = AssignmentDefinition.Compile(False)
    End Sub

    Private _delegate As Func(Of System.Collections.IDictionary, Object)
    Private _hasBeenSet As Boolean = False

    Public Overrides Property Value As String
        Get
            ' A disposed proxy returns Nothing rather than evaluating the delegate against a
            ' released item.
            If Me.IsDisposed Then Return Nothing
            If Me.InitialValue IsNot Nothing Then Return InitialValue
            Using timer As New SolbeLia.Library.Diagnostics.TimeMeasure("Read expression variable " & Name)
                ' Once set, the stored value replaces the expression result for good. This flag is
                ' private to this class, separate from any base flag.
                If (_hasBeenSet) Then
                    Trace.WriteLine($"Expression variable '{Definition.Name}' value has already been set...")
                    Dim existingValue = GetValue()
                    Trace.WriteLine($"Expression value = '{existingValue}'")
                    Return existingValue
                End If
                Trace.WriteLine($"Getting expression variable '{Definition.Name}' value...")
                Dim rawValue As Object
                Using New SolbeLia.Library.Diagnostics.TimeMeasure("Invoking delegate")
                    ' The item is passed as the dictionary argument of the compiled expression.
                    rawValue = _delegate.Invoke(Me.Item)
                End Using
                If rawValue Is Nothing Then
                    Trace.WriteLine($"Value was nothing.")
                    Return String.Empty
                End If
                ' Invariant culture keeps the text stable. For example, a Double 1.5 always
                ' becomes "1.5", never "1,5" under a comma-decimal culture.
                Dim result = Convert.ToString(rawValue, CultureInfo.InvariantCulture)
                Trace.WriteLine($"Get expression variable value '{result}'")
                Return result
            End Using
        End Get
        Set(value As String)
            Using New TraceCategory()
                Trace.WriteLine($"Setting expression variable value '{value}'")
                ' Only the first write flips the flag; later writes simply store the new value.
                If _hasBeenSet = False Then
                    Trace.WriteLine($"Expression variable value is set for the first time.")
                    _hasBeenSet = True
                End If
                SetValue(value)
            End Using
        End Set
    End Property
End Class

''' <summary>
''' Assignment proxy that maps a key to a value through the definition's lookup table. The key comes
''' from a compiled expression or, without one, from the inherited source-variable value.
''' </summary>
Public Class LookupVariableProxy : Inherits AssignmentVariableProxy

    Friend Sub New(item As Item, definition As AssignVariableValueSection, bomrow As BomRow, initialValue As String)
        MyBase.New(item, definition, bomrow, initialValue)
        CompileExpression()
    End Sub

    Private Sub CompileExpression()
        ' With no expression, _delegate stays Nothing and LookupValue falls back to MyBase.Value
        ' for the key.
        If String.IsNullOrEmpty(AssignmentDefinition.Expression) Then Return
        _delegate = AssignmentDefinition.Compile(False)
    End Sub

    Private _delegate As Func(Of System.Collections.IDictionary, Object)

    ''' <summary>
    ''' Returns an empty string unless the table, key column and value column are all defined. The
    ''' last key and its result are cached, so only a changed key triggers a query.
    ''' </summary>
    Private Function LookupValue() As String
        If AssignmentDefinition.LookupTable Is Nothing Then Return String.Empty
        If AssignmentDefinition.KeyColumn Is Nothing Then Return String.Empty
        If AssignmentDefinition.ValueColumn Is Nothing Then Return String.Empty

        Dim key As String
        If _delegate Is Nothing Then
            ' MyBase.Value is the assignment getter. InitialValue is already known to be Nothing
            ' here, so this reads the source variable from the row or the item.
            key = MyBase.Value
        Else
            Dim keyValue = _delegate.Invoke(Me.Item)
            ' When the expression yields Nothing, CStr gives Nothing, so the key is never cached
            ' and each read queries again.
            key = CStr(keyValue)
        End If

        ' For example, reading with key "A" twice runs DoLookup once; switching to "B" runs it
        ' again and replaces the cache.
        If _previousKey IsNot Nothing Then
            If _previousKey.Equals(key) Then
                Return _previousValue
            End If
        End If

        _previousKey = key
        _previousValue = DoLookup(key)
        Return _previousValue
    End Function

    Private Function DoLookup(key As String) As String
        Using New SolbeLia.Library.Diagnostics.TimeMeasure("Performing lookup query")
            ' The lookup delegate is compiled afresh on every query; only the key/result cache
            ' avoids repeated work.
            Dim [delegate] = AssignmentDefinition.CompileLookup()
            Return [delegate].Invoke(key)
        End Using
    End Function

    Private _previousKey As String
    Private _previousValue As String

    Public Overrides Property Value As String
        Get
            ' A non-Nothing InitialValue bypasses the lookup entirely. Assignments to Value are
            ' ignored.
            If Me.InitialValue IsNot Nothing Then Return Me.InitialValue
            Using New SolbeLia.Library.Diagnostics.TimeMeasure("Performing lookup")
                Return LookupValue()
            End Using
        End Get
        Set(value As String)
            'Not possible
        End Set
    End Property

End Class

End Namespace
