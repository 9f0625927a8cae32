Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The values a selection level holds for the variables' targets: the global values, the
    ''' values of one document or configuration, or those of one item. One cache item per target,
    ''' made on first use; edits stay in the items until they are committed.
    ''' </summary>
    Public Class Cache
        Inherits Library.ObservableBase(Of CacheItemValueChangedFeed)

        Private ReadOnly _parent As Cache
        Private ReadOnly _owner As Object
        Private ReadOnly _key As String
        Private ReadOnly _documentReference As DocumentReference
        Private ReadOnly _items As New Dictionary(Of String, CacheItem)(StringComparer.OrdinalIgnoreCase)
        Private _isSuppressed As Boolean

        ''' <summary>
        ''' A cache of values that belong to no document (the global values, an item's own values).
        ''' </summary>
        Public Sub New()
            _key = String.Empty
        End Sub

        ''' <summary>
        ''' The cache of a document or configuration.
        ''' </summary>
        Public Sub New(reference As DocumentReference)
            _documentReference = reference
            _key = If(reference Is Nothing, String.Empty, reference.Key)
        End Sub

        ''' <summary>
        ''' The cache of an item (owner) whose values fall back on the parent cache (the referenced
        ''' configuration's, or the item it copies).
        ''' </summary>
        Public Sub New(parent As Cache, owner As Object, key As String)
            _parent = parent
            _owner = owner
            _key = key
            If parent IsNot Nothing Then _documentReference = parent.DocumentReference
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property

        Public ReadOnly Property Parent As Cache
            Get
                Return _parent
            End Get
        End Property

        Public ReadOnly Property Owner As Object
            Get
                Return _owner
            End Get
        End Property

        Public ReadOnly Property DocumentReference As DocumentReference
            Get
                Return _documentReference
            End Get
        End Property

        Public ReadOnly Property Items As IEnumerable(Of CacheItem)
            Get
                SyncLock _items
                    Return _items.Values.ToList()
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property ItemsWithChanges As IEnumerable(Of CacheItem)
            Get
                Return Items.Where(Function(i) i.HasChanges).ToList()
            End Get
        End Property

        Public ReadOnly Property HasChanges As Boolean
            Get
                Return Items.Any(Function(i) i.HasChanges)
            End Get
        End Property

        Private Shared Function KeyOf(target As VariableTargetSection) As String
            Dim path = target.ParameterPath
            Return If(String.IsNullOrEmpty(path), target.Id, path)
        End Function

        ''' <summary>
        ''' The cache item of the target, made on first use.
        ''' </summary>
        Default Public ReadOnly Property Item(target As VariableTargetSection) As CacheItem
            Get
                Dim key = KeyOf(target)
                SyncLock _items
                    Dim existing As CacheItem = Nothing
                    If _items.TryGetValue(key, existing) Then Return existing
                    Dim created = CreateItem(target, key)
                    _items.Add(key, created)
                    Return created
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' A target of the document's properties reads and writes the document; any other target
        ''' keeps its value in the cache.
        ''' </summary>
        Protected Overridable Function CreateItem(target As VariableTargetSection, key As String) As CacheItem
            Dim customProperty = TryCast(target, CustomPropertyVariableTargetSection)
            If customProperty IsNot Nothing AndAlso _documentReference IsNot Nothing Then
                Return New DocumentPropertyCacheItem(key, Me, customProperty.PropertyName)
            End If
            Return New TemporaryVariable(key, Me)
        End Function

        ''' <summary>
        ''' Tells the subscribers that an item's value changed.
        ''' </summary>
        Public Sub NotifyVariableValueChanged(item As CacheItem)
            If _isSuppressed Then Return
            NotifyOnNext(New CacheItemValueChangedFeed(item))
        End Sub

        Public Sub CommitChanges()
            For Each item As CacheItem In ItemsWithChanges
                item.Commit()
            Next
        End Sub

        Public Sub CancelChanges()
            For Each item As CacheItem In ItemsWithChanges
                item.RevertChanges()
            Next
        End Sub

        Friend Sub SuppressNotifications()
            _isSuppressed = True
        End Sub

        Friend Sub ResumeNotifications()
            _isSuppressed = False
        End Sub

    End Class

    ''' <summary>
    ''' The value a cache keeps for one target. The value is read once from its source; changes
    ''' are kept until Commit writes them (or RevertChanges drops them).
    ''' </summary>
    Public MustInherit Class CacheItem

        Private ReadOnly _cache As Cache
        Private _value As String
        Private _originalValue As String
        Private _expression As String
        Private _hasBeenRead As Boolean
        Private _isChangedByUser As Boolean

        Protected Sub New(cache As Cache)
            _cache = cache
        End Sub

        Protected Sub New(cache As Cache, clonedItem As CacheItem)
            _cache = cache
            If clonedItem IsNot Nothing Then
                _value = clonedItem.Value
                _originalValue = clonedItem._originalValue
                _expression = clonedItem._expression
                _hasBeenRead = True
            End If
        End Sub

        Public MustOverride ReadOnly Property Id As String

        Public MustOverride Function Clone(cache As Cache) As CacheItem

        Public Overridable ReadOnly Property Name As String
            Get
                Return Id
            End Get
        End Property

        Public ReadOnly Property Cache As Cache
            Get
                Return _cache
            End Get
        End Property

        ''' <summary>
        ''' The value as read from the source, or as last committed.
        ''' </summary>
        Public ReadOnly Property OriginalValue As String
            Get
                EnsureRead()
                Return _originalValue
            End Get
        End Property

        Public Overridable Property Value As String
            Get
                EnsureRead()
                Return _value
            End Get
            Set(value As String)
                EnsureRead()
                If _value = value Then Return
                _value = value
                _isChangedByUser = True
                NotifyCacheItemChanged(Me)
                _cache?.NotifyVariableValueChanged(Me)
            End Set
        End Property

        Public Overridable Property Expression As String
            Get
                Return If(_expression, Value)
            End Get
            Set(value As String)
                _expression = value
                NotifyCacheItemChanged(Me)
            End Set
        End Property

        ''' <summary>
        ''' True while the value is a default the profile proposed, not one the user entered.
        ''' </summary>
        Public Property IsDefaultValue As Boolean

        ''' <summary>
        ''' Puts the proposed default into the value; set by SetDefaultValue, run on commit.
        ''' </summary>
        Public Property ApplyDefaultValue As Action

        Public ReadOnly Property HasPendingDefaultValues As Boolean
            Get
                Return ApplyDefaultValue IsNot Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property HasChanges As Boolean
            Get
                If Not _hasBeenRead Then Return False
                Return Not String.Equals(If(_value, String.Empty), If(_originalValue, String.Empty), StringComparison.Ordinal)
            End Get
        End Property

        Public Property IsChangedByUser As Boolean
            Get
                Return _isChangedByUser AndAlso HasChanges
            End Get
            Set(value As Boolean)
                _isChangedByUser = value
            End Set
        End Property

        Private Sub EnsureRead()
            If _hasBeenRead Then Return
            _hasBeenRead = True
            _value = ReadValue()
            _originalValue = _value
        End Sub

        ''' <summary>
        ''' Reads the value from its source; the base has none.
        ''' </summary>
        Protected Overridable Function ReadValue() As String
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes the value to its source; the base keeps it in memory only.
        ''' </summary>
        Protected Overridable Sub WriteValue(value As String)
        End Sub

        ''' <summary>
        ''' Reads the value from the source again, dropping uncommitted changes.
        ''' </summary>
        Public Overridable Sub Initialize()
            _hasBeenRead = False
            _isChangedByUser = False
        End Sub

        Public Sub Commit()
            Dim applyDefault = ApplyDefaultValue
            ApplyDefaultValue = Nothing
            applyDefault?.Invoke()
            If HasChanges Then WriteValue(_value)
            _originalValue = _value
            _isChangedByUser = False
            IsDefaultValue = False
        End Sub

        Public Sub RevertChanges()
            ApplyDefaultValue = Nothing
            If Not _hasBeenRead Then Return
            _value = _originalValue
            _isChangedByUser = False
            NotifyCacheItemChanged(Me)
            _cache?.NotifyVariableValueChanged(Me)
        End Sub

        Protected Friend Overridable Sub NotifyCacheItemChanged(item As CacheItem)
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}={1}", Id, Value)
        End Function

    End Class

    ''' <summary>
    ''' A custom property of the cache's document (or configuration), read and written through
    ''' the document's parameters.
    ''' </summary>
    Public Class DocumentPropertyCacheItem
        Inherits CacheItem

        Private ReadOnly _id As String
        Private ReadOnly _propertyName As String

        Public Sub New(id As String, cache As Cache, propertyName As String)
            MyBase.New(cache)
            _id = id
            _propertyName = propertyName
        End Sub

        Protected Sub New(id As String, cache As Cache, propertyName As String, clonedItem As CacheItem)
            MyBase.New(cache, clonedItem)
            _id = id
            _propertyName = propertyName
        End Sub

        Public Overrides ReadOnly Property Id As String
            Get
                Return _id
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return _propertyName
            End Get
        End Property

        Public Overrides Function Clone(cache As Cache) As CacheItem
            Return New DocumentPropertyCacheItem(_id, cache, _propertyName, Me)
        End Function

        Private Function FindParameter() As IParameter
            Dim reference = Cache.DocumentReference
            If reference Is Nothing OrElse Not reference.Read() Then Return Nothing
            Dim document = reference.Document
            If document Is Nothing OrElse document.Parameters Is Nothing Then Return Nothing
            Dim configuration As IConfiguration = Nothing
            If Not String.IsNullOrEmpty(reference.ConfigurationName) AndAlso document.Configurations.ContainsKey(reference.ConfigurationName) Then
                configuration = document.Configurations(reference.ConfigurationName)
            End If
            Dim feature = reference.CustomPropertiesFeature()
            If feature Is Nothing Then Return Nothing
            Return document.Parameters(feature.CreateParameterInfo(_propertyName), configuration)
        End Function

        Protected Overrides Function ReadValue() As String
            Dim parameter = FindParameter()
            If parameter Is Nothing OrElse parameter.Value Is Nothing Then Return Nothing
            Return Convert.ToString(parameter.Value, Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' A document read through the Document Manager (no CAD session) is written on a writable
        ''' connection and saved, so that the value reaches the file.
        ''' </summary>
        Protected Overrides Sub WriteValue(value As String)
            Dim parameter = FindParameter()
            If parameter Is Nothing Then Return
            Dim document = Cache.DocumentReference.Document
            Dim onFile = document.Context?.ContextType = DocumentContextType.FileSystem
            If onFile Then document.OpenConnection(False)
            parameter.Value = value
            TryCast(parameter, IParameterCommit)?.Commit()
            If onFile Then
                document.Save()
                document.CloseConnection()
            End If
        End Sub

    End Class

End Namespace
