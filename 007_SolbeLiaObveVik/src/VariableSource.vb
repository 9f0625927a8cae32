Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' What BOM rows and items share: the profile's variables of one selection, each made on first
    ''' use from its definition and the value the selection was read with, the selection's
    ''' classification, and the feed of its value changes. As a dictionary (IItem.Variables, the
    ''' parameters of a custom expression) it holds the variables' values by their equation names.
    ''' </summary>
    Public MustInherit Class VariableSource
        Implements IVariableSource, INotifyPropertyChanged, IDisposable, IObservable(Of FeedBase), IDictionary

        Private ReadOnly _mode As DocumentManagerMode
        Private ReadOnly _initialValues As IDictionary(Of String, Object)
        Private ReadOnly _staticClassificationBitmask As ClassificationBitmask?
        Private ReadOnly _variables As New ConcurrentDictionary(Of String, VariableProxy)(StringComparer.Ordinal)
        Private ReadOnly _observers As New List(Of IObserver(Of FeedBase))
        Private _valueSource As Activities.Api.VariableValueSource = Activities.Api.VariableValueSource.Any
        Private _isDisposed As Boolean

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event VariableValueChanged As VariableValueChangedHandler

        Protected Sub New(mode As DocumentManagerMode, Optional initialValues As IDictionary(Of String, Object) = Nothing, Optional classificationBitmask As ClassificationBitmask? = Nothing)
            _mode = mode
            _initialValues = If(initialValues, New Dictionary(Of String, Object))
            _staticClassificationBitmask = classificationBitmask
        End Sub

        Public ReadOnly Property Mode As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        ''' <summary>
        ''' The values the selection was read with, by variable id.
        ''' </summary>
        Friend ReadOnly Property InitialVariableValues As IDictionary(Of String, Object)
            Get
                Return _initialValues
            End Get
        End Property

        Public ReadOnly Property IsDisposed As Boolean
            Get
                Return _isDisposed
            End Get
        End Property

#Region "Variables"

        Protected MustOverride Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy

        Private Function FindDefinition(variableRef As String) As VariableSection
            Dim profile = _mode?.Profile
            If profile Is Nothing OrElse profile.Root Is Nothing OrElse String.IsNullOrEmpty(variableRef) Then Return Nothing
            Return profile.Root.Variables.AllVariables.FirstOrDefault(Function(v) v.Id = variableRef OrElse v.Name = variableRef)
        End Function

        ''' <summary>
        ''' The variable with the id (or name); Nothing when the profile defines none.
        ''' </summary>
        Default Public Overridable ReadOnly Property Variable(variableRef As String) As VariableProxy Implements IVariableSource.Variable
            Get
                Dim existing As VariableProxy = Nothing
                If variableRef IsNot Nothing AndAlso _variables.TryGetValue(variableRef, existing) Then Return existing
                Dim definition = FindDefinition(variableRef)
                If definition Is Nothing Then Return Nothing
                Return _variables.GetOrAdd(definition.Id, Function(id)
                                                             Dim initial As Object = Nothing
                                                             _initialValues.TryGetValue(id, initial)
                                                             Return CreateVariable(definition, If(initial Is Nothing, Nothing, initial.ToString()))
                                                         End Function)
            End Get
        End Property

        ''' <summary>
        ''' The variable by its reference, as the type proxies ask for it.
        ''' </summary>
        Public ReadOnly Property Item(variableRef As String) As VariableProxy Implements IVariableSource.Item
            Get
                Return Variable(variableRef)
            End Get
        End Property

        Public ReadOnly Property HasVariable(variableRef As String) As Boolean Implements IVariableSource.HasVariable
            Get
                Return FindDefinition(variableRef) IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' The variables made so far.
        ''' </summary>
        Public ReadOnly Property Variables As IEnumerable(Of VariableProxy)
            Get
                Return _variables.Values.ToList()
            End Get
        End Property

        Public Overridable ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                Return Enumerable.Empty(Of CacheItem)()
            End Get
        End Property

        Public Overridable Property ValueSource As Activities.Api.VariableValueSource Implements Activities.Api.IVariableSource.ValueSource
            Get
                Return _valueSource
            End Get
            Set(value As Activities.Api.VariableValueSource)
                _valueSource = value
                OnPropertyChanged(New PropertyChangedEventArgs("ValueSource"))
            End Set
        End Property

        Public ReadOnly Property DefaultValueType(definition As VariableSection) As DefaultValueType Implements IVariableSource.DefaultValueType
            Get
                Return definition?.DefaultValueType
            End Get
        End Property

        Public ReadOnly Property ValidationTypes(definition As VariableSection) As IEnumerable(Of VariableValidationType) Implements IVariableSource.ValidationTypes
            Get
                Return GetValidationTypes(definition.Id)
            End Get
        End Property

        ''' <summary>
        ''' The validations of the variable the profile defines for it.
        ''' </summary>
        Friend Overridable Function GetValidationTypes(variableRef As String) As IEnumerable(Of VariableValidationType)
            Dim definition = FindDefinition(variableRef)
            If definition Is Nothing Then Return Enumerable.Empty(Of VariableValidationType)()
            Return definition.Validations.Select(Function(v) v.Type).ToList()
        End Function

        Public Sub NotifyVariableChanged(variableRef As String) Implements IVariableSource.NotifyVariableChanged
            RaiseEvent VariableValueChanged(Me, New VariableValueChangedEventArgs(variableRef))
            OnPropertyChanged(New PropertyChangedEventArgs("Item[]"))
        End Sub

        Public Sub NotifyExistsChanged(variableRef As String) Implements IVariableSource.NotifyExistsChanged
            OnPropertyChanged(New PropertyChangedEventArgs("Item[]"))
        End Sub

        ''' <summary>
        ''' Writes the pending values of every variable to their targets.
        ''' </summary>
        Public Overridable Sub ApplyChanges() Implements IVariableSource.ApplyChanges
            For Each cacheItem In AllCacheItems.Where(Function(c) c.HasChanges).ToList()
                cacheItem.Commit()
            Next
        End Sub

        Public Overridable Sub CancelCanges() Implements IVariableSource.CancelCanges
            For Each cacheItem In AllCacheItems.Where(Function(c) c.HasChanges).ToList()
                cacheItem.RevertChanges()
            Next
            For Each proxy In Variables
                proxy.NotifyValueChanged()
            Next
        End Sub

        Public Overridable Sub InvalidateCacheItems() Implements IVariableSource.InvalidateCacheItems
            For Each cacheItem In AllCacheItems.ToList()
                cacheItem.Initialize()
            Next
        End Sub

        ''' <summary>
        ''' Takes the values (by variable id) as the initial values of the variables not made yet.
        ''' </summary>
        Friend Sub SetInitialVariables(values As IDictionary(Of String, Object))
            If values Is Nothing OrElse values Is _initialValues Then Return
            For Each pair In values
                _initialValues(pair.Key) = pair.Value
            Next
        End Sub

        ''' <summary>
        ''' Validates every variable made so far.
        ''' </summary>
        Public Sub Validate()
            For Each proxy In Variables.ToList()
                proxy.Validate(GetValidationTypes(proxy.Definition.Id))
            Next
        End Sub

        Public Sub ResetInitialValue(id As String) Implements IVariableSource.ResetInitialValue
            _initialValues.Remove(id)
        End Sub

#End Region

#Region "Values by name"

        Private Function FindDefinitionByName(key As Object) As VariableSection
            Dim profile = _mode?.Profile
            If profile Is Nothing OrElse profile.Root Is Nothing OrElse key Is Nothing Then Return Nothing
            Return profile.Root.Variables.FindVariableByEquationName(key.ToString())
        End Function

        Private Function ValuesByName() As Hashtable
            Dim values As New Hashtable(StringComparer.OrdinalIgnoreCase)
            If _mode?.Profile?.Root Is Nothing Then Return values
            For Each definition In _mode.Profile.Root.Variables.AllVariables
                values(definition.EquationVariableName) = Variable(definition.Id)?.Value
            Next
            Return values
        End Function

        Private Property IDictionary_Item(key As Object) As Object Implements IDictionary.Item
            Get
                Dim definition = FindDefinitionByName(key)
                Return If(definition Is Nothing, Nothing, Variable(definition.Id)?.Value)
            End Get
            Set(value As Object)
                Throw New NotSupportedException()
            End Set
        End Property

        Private ReadOnly Property IDictionary_Keys As ICollection Implements IDictionary.Keys
            Get
                Return ValuesByName().Keys
            End Get
        End Property

        Private ReadOnly Property IDictionary_Values As ICollection Implements IDictionary.Values
            Get
                Return ValuesByName().Values
            End Get
        End Property

        Private ReadOnly Property IDictionary_IsReadOnly As Boolean Implements IDictionary.IsReadOnly
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property IDictionary_IsFixedSize As Boolean Implements IDictionary.IsFixedSize
            Get
                Return True
            End Get
        End Property

        Private ReadOnly Property ICollection_Count As Integer Implements ICollection.Count
            Get
                Return ValuesByName().Count
            End Get
        End Property

        Private ReadOnly Property ICollection_SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property ICollection_IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return False
            End Get
        End Property

        Private Function IDictionary_Contains(key As Object) As Boolean Implements IDictionary.Contains
            Return FindDefinitionByName(key) IsNot Nothing
        End Function

        Private Sub IDictionary_Add(key As Object, value As Object) Implements IDictionary.Add
            Throw New NotSupportedException()
        End Sub

        Private Sub IDictionary_Clear() Implements IDictionary.Clear
            Throw New NotSupportedException()
        End Sub

        Private Sub IDictionary_Remove(key As Object) Implements IDictionary.Remove
            Throw New NotSupportedException()
        End Sub

        Private Function IDictionary_GetEnumerator() As IDictionaryEnumerator Implements IDictionary.GetEnumerator
            Return ValuesByName().GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ValuesByName().GetEnumerator()
        End Function

        Private Sub ICollection_CopyTo(array As Array, index As Integer) Implements ICollection.CopyTo
            ValuesByName().CopyTo(array, index)
        End Sub

#End Region

#Region "Selection"

        Public Overridable ReadOnly Property IsRoot As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overridable ReadOnly Property DocumentType As DocumentType
            Get
                Return DocumentType.Unknown
            End Get
        End Property

        Public Overridable ReadOnly Property ReferencedConfiguration As DocumentReference Implements IVariableSource.ReferencedConfiguration
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property ReferencedDocument As DocumentReference Implements IVariableSource.ReferencedDocument
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable ReadOnly Property ISelection_FullPath As String
            Get
                Return ReferencedConfiguration?.FullPath
            End Get
        End Property

        Protected Overridable ReadOnly Property ISelection_Name As String
            Get
                Return ReferencedConfiguration?.FileName
            End Get
        End Property

        Protected Overridable ReadOnly Property ISelection_Parent As ISelection
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The classification the selection was read with; the rows and items work it out from
        ''' their documents when there is none.
        ''' </summary>
        Protected Overridable Function ResolveStaticClassificationBitmask() As ClassificationBitmask
            Return _staticClassificationBitmask.GetValueOrDefault()
        End Function

        Public ReadOnly Property ClassificationBitmask As ClassificationBitmask
            Get
                Return ResolveStaticClassificationBitmask()
            End Get
        End Property

#End Region

#Region "Feed"

        Public Function Subscribe(observer As IObserver(Of FeedBase)) As IDisposable Implements IObservable(Of FeedBase).Subscribe
            SyncLock _observers
                _observers.Add(observer)
            End SyncLock
            Return New Unsubscriber(Me, observer)
        End Function

        Public Function Subscribe(onNext As Action(Of FeedBase)) As IDisposable
            Return Subscribe(New ActionObserver(onNext))
        End Function

        ''' <summary>
        ''' Subscribes to the feeds of one kind only.
        ''' </summary>
        Public Function Subscribe(Of T As FeedBase)(onNext As Action(Of T)) As IDisposable
            Return Subscribe(New ActionObserver(Sub(feed)
                                                    Dim typed = TryCast(feed, T)
                                                    If typed IsNot Nothing Then onNext(typed)
                                                End Sub))
        End Function

        ''' <summary>
        ''' Passes a feed of the selection (a value change of one of its variables, for instance)
        ''' on to its subscribers.
        ''' </summary>
        Protected Overridable Sub NotifyOnNext(value As FeedBase)
            Dim observers As IObserver(Of FeedBase)()
            SyncLock _observers
                observers = _observers.ToArray()
            End SyncLock
            For Each observer In observers
                observer.OnNext(value)
            Next
        End Sub

        Private Class Unsubscriber
            Implements IDisposable

            Private ReadOnly _source As VariableSource
            Private ReadOnly _observer As IObserver(Of FeedBase)

            Public Sub New(source As VariableSource, observer As IObserver(Of FeedBase))
                _source = source
                _observer = observer
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                SyncLock _source._observers
                    _source._observers.Remove(_observer)
                End SyncLock
            End Sub
        End Class

        Private Class ActionObserver
            Implements IObserver(Of FeedBase)

            Private ReadOnly _onNext As Action(Of FeedBase)

            Public Sub New(onNext As Action(Of FeedBase))
                _onNext = onNext
            End Sub

            Public Sub OnNext(value As FeedBase) Implements IObserver(Of FeedBase).OnNext
                _onNext(value)
            End Sub

            Public Sub OnError([error] As Exception) Implements IObserver(Of FeedBase).OnError
            End Sub

            Public Sub OnCompleted() Implements IObserver(Of FeedBase).OnCompleted
            End Sub
        End Class

#End Region

        Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
            RaiseEvent PropertyChanged(Me, e)
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If _isDisposed Then Return
            _isDisposed = True
            If disposing Then
                For Each proxy In _variables.Values
                    proxy.Dispose()
                Next
                _variables.Clear()
                SyncLock _observers
                    _observers.Clear()
                End SyncLock
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    ''' <summary>
    ''' A variable of a selection changed its value.
    ''' </summary>
    Public Class VariableValueChangedEventArgs
        Inherits EventArgs

        Public Sub New(variableRef As String)
            Me.VariableRef = variableRef
        End Sub

        Public ReadOnly Property VariableRef As String

    End Class

End Namespace
