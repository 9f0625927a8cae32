Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Threading


''' <summary>
''' A class that can be inherited by a class that needs to load
''' asynchronous data that the user will want the option to
''' save. sample usage in documents/asynchronousdataobject.md
''' </summary>
Public Class AsynchronousDataObject
    Implements INotifyPropertyChanged, IDisposable

#Region "Private Data"
    ''' <summary>
    ''' Parent object, if any
    ''' </summary>
    Private ReadOnly _parent As AsynchronousDataObject

#End Region

#Region "Construction"
    ''' <summary>
    ''' Constructor for the root object.
    ''' </summary>
    ''' <param name="messagePump">A message queue that is set up to
    ''' marshal commands into the Ui thread.</param>
    Public Sub New(messagePump As MessageQueue)
        ' save my values...
        _messagePump = messagePump
    End Sub

    ''' <summary>
    ''' Constructor called by owner object. Use Owner property
    ''' to get to Owner object inside constructors.
    ''' </summary>
    ''' <param name="parent">Owner object.</param>
    Public Sub New(parent As AsynchronousDataObject)
        ' A child must have an owner, because it takes its message pump from the owner.
        If (parent Is Nothing) Then
            Throw New ArgumentNullException("parent")
        End If

        ' save my values...
        _parent = parent
        ' The whole tree shares the root's message pump, so all notices are marshalled to the
        ' same UI dispatcher.
        _messagePump = parent._messagePump
    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Gets the owner object.
    ''' </summary>
    Protected ReadOnly Property Parent As AsynchronousDataObject
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' Every object starts Uninitialized and Idle until a proxy or child reports otherwise.
    ''' </summary>
    Private _dataState As DataState = DataState.Uninitialized
    ''' <summary>
    ''' Indicates whether the object is up-to-date or not.
    ''' </summary>
    Public Property DataState As DataState
        Get
            Return _dataState
        End Get
        Private Set(ByVal value As DataState)
            ' Nothing is raised when the value is unchanged. DataStateChanged runs on the
            ' calling thread before PropertyChanged is marshalled. Parents listen to
            ' DataStateChanged to aggregate state.
            If Not _dataState = value Then
                _dataState = value
                OnDataStateChanged(EventArgs.Empty)
                OnPropertyChanged(New PropertyChangedEventArgs("DataState"))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Raised when the DataState property value changed.
    ''' </summary>
    Public Event DataStateChanged As EventHandler

    ''' <summary>
    '''  Raises the DataStateChanged Event.
    ''' </summary>
    ''' <param name="e">Contains event data.</param>
    Protected Overridable Sub OnDataStateChanged(ByVal e As EventArgs)
        RaiseEvent DataStateChanged(Me, e)
    End Sub

    Private _objectState As ObjectState = ObjectState.Idle
    ''' <summary>
    ''' Indicates whether the object is in the process to load or save.
    ''' </summary>
    Public Property ObjectState As ObjectState
        Get
            Return _objectState
        End Get
        Private Set(value As ObjectState)
            If Not _objectState = value Then
                _objectState = value
                OnObjectStateChanged(EventArgs.Empty)
                OnPropertyChanged(New PropertyChangedEventArgs("ObjectState"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised when the ObjectState property value changed.
    ''' </summary>
    Public Event ObjectStateChanged As EventHandler

    ''' <summary>
    '''  Raises the ObjectStateChanged Event.
    ''' </summary>
    ''' <param name="e">Contains event data.</param>
    Protected Overridable Sub OnObjectStateChanged(ByVal e As EventArgs)
        RaiseEvent ObjectStateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Defaults to True. It only controls how proxies raise their value events; PropertyChanged
    ''' marshalling does not depend on it.
    ''' </summary>
    Private _async As Boolean = True
    Public Property Async As Boolean
        Get
            Return _async
        End Get
        Set(value As Boolean)
            _async = value
        End Set
    End Property

#End Region

#Region "Protected Declarations"
    Private ReadOnly _messagePump As MessageQueue
    ''' <summary>
    ''' The message queue to be used by this object to marshall
    ''' commands to the Ui thread.
    ''' </summary>
    Protected Friend ReadOnly Property MessagePump As MessageQueue
        Get
            Return _messagePump
        End Get
    End Property

#End Region

#Region "Object relation management"

    Private ReadOnly _children As New List(Of AsynchronousDataObject)

    Private ReadOnly _proxies As New List(Of ValueProxy)

    Public Sub Update()
        ' Update, CommitChanges and ResetChanges act only on this object's proxies, in
        ' registration order. Child objects are not visited.
        For Each p In _proxies
            p.Update()
        Next
    End Sub

    Public Sub CommitChanges()
        For Each p In _proxies
            p.Commit()
        Next
    End Sub

    Public Sub ResetChanges()
        For Each p In _proxies
            p.Reset()
        Next
    End Sub

    Protected Function GetValue(Of T)(ByVal prop As ValueProxy) As T
        ' prop must be a ValueProxy(Of T) with this exact T, otherwise the cast throws
        ' InvalidCastException. The same applies to SetValue.
        Return CType(prop, ValueProxy(Of T)).Value
    End Function
    Protected Sub SetValue(Of T)(ByVal prop As ValueProxy, ByVal Value As T)
        CType(prop, ValueProxy(Of T)).Value = Value
    End Sub

    Protected Function RegisterProperty(Of T)(
            ByVal propertyName As String,
            defaultValue As T,
            getMethod As Func(Of FetchOperationResult(Of T)),
            Optional setMethod As Func(Of T, Boolean) = Nothing,
            Optional updateMethod As Action(Of T) = Nothing,
            Optional equalsMethod As Func(Of T, T, Boolean) = Nothing,
            Optional disposeMethod As Action(Of T) = Nothing) As ValueProxy

        ' The proxy is registered right away, so its DataState changes feed this object's
        ' DataState from the start.
        Dim p = New ValueProxy(Of T)(Me, propertyName, defaultValue, getMethod, setMethod, updateMethod, equalsMethod, disposeMethod)
        AddProxy(p)
        Return p
    End Function

    Public Sub AddChild(ByVal child As AsynchronousDataObject)
        ' A duplicate add is ignored, so the handler is never attached twice.
        If Not _children.Contains(child) Then
            AddHandler child.DataStateChanged, AddressOf OnChildDataStateChanged
            _children.Add(child)

            ' do initial analysis of values...
            OnChildDataStateChanged(child, EventArgs.Empty)
        End If
    End Sub

    Public Sub RemoveChild(ByVal child As AsynchronousDataObject)
        ' Removing a child that is not present does nothing. The parent's DataState is not
        ' recalculated after a removal.
        If _children.Contains(child) Then
            RemoveHandler child.DataStateChanged, AddressOf OnChildDataStateChanged
            _children.Remove(child)
        End If
    End Sub

    Public Sub AddProxy(ByVal p As ValueProxy)
        ' There is no duplicate check here. Adding the same proxy twice attaches two handlers,
        ' and Update, Commit and Reset then visit it twice.
        AddHandler p.DataStateChanged, AddressOf OnProxyDataStateChanged
        _proxies.Add(p)
    End Sub

    Public Sub RemoveProxy(ByVal p As ValueProxy)
        ' Removing a proxy does not recalculate the owner's DataState either.
        If _proxies.Contains(p) Then
            RemoveHandler p.DataStateChanged, AddressOf OnProxyDataStateChanged
            _proxies.Remove(p)
        End If
    End Sub

#End Region

#Region " INotifyPropertyChanged Implementation "

    ''' <summary>
    ''' Notifies the UI that a property has changed its value. Make sure the UI is updated according to the
    ''' MSAA UI guidelines (disabled controls are deactivated, etc.)
    ''' </summary>        
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) _
    Implements INotifyPropertyChanged.PropertyChanged


    ''' <summary>
    '''  Raises the PropertyChangedEvent, ensuring the execution in the Ui thread.
    ''' </summary>
    ''' <param name="e">Contains event data.</param>
    '''  
    Protected Friend Overridable Sub OnPropertyChanged(ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        ' Raised directly when already on the UI thread. Otherwise the call re-enters itself
        ' through the dispatcher, so PropertyChanged always fires on the UI thread.
        If Thread.CurrentThread Is _messagePump.UiDispatcher.Thread Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            ' Invoke is synchronous: a background caller blocks here until every
            ' PropertyChanged handler has run on the UI thread.
            _messagePump.UiDispatcher.Invoke( _
              New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub

#End Region

#Region "Handling of child objects"

    ''' <summary>
    ''' Called in response to a Child's DataStateChanged event.
    ''' </summary>
    ''' <param name="sender">The Child object.</param>
    ''' <param name="e">Event arguments.</param>
    Protected Overridable Sub OnChildDataStateChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim aSender = DirectCast(sender, AsynchronousDataObject)
        Select Case aSender.DataState
            Case DataState.ChangedByUser
                DataState = DataState.ChangedByUser
            Case DataState.UpToDateWithSource
                ' The parent returns to UpToDateWithSource only when every child is up to
                ' date. A child that is still Uninitialized keeps the parent in its current
                ' state.
                If _children.Where(Function(a) Not a.DataState = DataState.UpToDateWithSource).Select(Function(a) a).Count = 0 _
                    AndAlso Not _proxies.Any(Function(p) p.DataState = DataState.ChangedByUser) Then
                    DataState = DataState.UpToDateWithSource
                End If
            ' An Uninitialized child leaves the parent's state unchanged.
            Case DataState.Uninitialized
        End Select
    End Sub

    Protected Overridable Sub OnProxyDataStateChanged(sender As Object, e As EventArgs)
        Dim aSender = DirectCast(sender, ValueProxy)
        Select Case aSender.DataState
            Case DataState.ChangedByUser
                DataState = DataState.ChangedByUser
            Case DataState.UpToDateWithSource
                ' Unlike children, an Uninitialized proxy does not block this. Only a proxy
                ' or child that is ChangedByUser keeps the owner marked as changed.
                If _proxies.Where(Function(p) p.DataState = DataState.ChangedByUser) _
                    .Select(Function(p) p).Count = 0 _
                    AndAlso Not _children.Any(Function(a) a.DataState = DataState.ChangedByUser) Then
                    DataState = DataState.UpToDateWithSource
                End If
            Case DataState.Uninitialized
                ' A single proxy going back to Uninitialized marks the whole owner
                ' Uninitialized.
                DataState = DataState.Uninitialized
        End Select
    End Sub

#End Region

#Region "Object state logic"

    Private WithEvents _dispatchOperations As New List(Of DispatcherOperation)
    Friend Sub StartOperation(operation As DispatcherOperation)

        ' if I have a parent object we need to pass it up...
        If Me._parent IsNot Nothing Then
            ' Each ancestor is told first, so every object up to the root tracks the operation
            ' and shows Working until it ends.
            _parent.StartOperation(operation)

        End If

        ' Only unfinished operations are tracked. An operation that has already completed or
        ' aborted would never raise its event and would leave the state stuck at Working.
        Select Case operation.Status
            Case DispatcherOperationStatus.Pending,
                DispatcherOperationStatus.Executing

                ' add event handler
                AddHandler operation.Completed, AddressOf OnOperationCompleted
                AddHandler operation.Aborted, AddressOf OnOperationAborted

                ' add to collection to keep track when done
                _dispatchOperations.Add(operation)

                ' set state to Working
                ObjectState = ObjectState.Working
        End Select

    End Sub

    ''' <summary>
    ''' Completed and Aborted are handled the same way. The object goes Idle only when its last
    ''' tracked operation ends.
    ''' </summary>
    Private Sub OnOperationCompleted(sender As Object, e As EventArgs)

        ' cast sender to strongly typed object
        Dim aSender = DirectCast(sender, DispatcherOperation)

        ' remove event handlers
        RemoveHandler aSender.Completed, AddressOf OnOperationCompleted
        RemoveHandler aSender.Aborted, AddressOf OnOperationAborted

        ' remove from collection
        If _dispatchOperations.Contains(aSender) Then

            ' remove from collection
            _dispatchOperations.Remove(aSender)

            ' determine if any more operations
            If _dispatchOperations.Count = 0 Then

                ' update status to Idle
                ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

    Private Sub OnOperationAborted(sender As Object, e As EventArgs)

        ' cast sender to strongly typed object
        Dim aSender = DirectCast(sender, DispatcherOperation)

        ' remove event handlers
        RemoveHandler aSender.Completed, AddressOf OnOperationCompleted
        RemoveHandler aSender.Aborted, AddressOf OnOperationAborted

        ' remove from collection
        If _dispatchOperations.Contains(aSender) Then

            ' remove from collection
            _dispatchOperations.Remove(aSender)

            ' determine if any more operations
            If _dispatchOperations.Count = 0 Then

                ' update status to Idle
                ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

#End Region

#Region "IDisposable Support"
    Private _isDisposed As Boolean = False

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then

                ' The array copy is needed because RemoveChild changes _children during the
                ' loop. Children are only detached, not disposed.
                For Each child In _children.ToArray
                    RemoveChild(child)
                Next

                ' Same copy for proxies. The proxies themselves are not disposed here.
                For Each p In _proxies.ToArray
                    RemoveProxy(p)
                Next
            End If

        End If
        _isDisposed = True

    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

End Class

''' <summary>
''' Track a value. This record is registered with the AsynchronousDataObject which manages it.
''' </summary>
Public Class ValueProxy
    Implements INotifyPropertyChanged, IDisposable

#Region "Construction"

    ''' <summary>
    ''' Protected, so only derived proxy classes can be created. Construction does not register
    ''' the proxy with the owner; AddProxy or RegisterProperty does that.
    ''' </summary>
    Protected Sub New(owner As AsynchronousDataObject, propertyName As String)

        _owner = owner
        _propertyName = propertyName

    End Sub

    Private _owner As AsynchronousDataObject
    Public ReadOnly Property Owner As AsynchronousDataObject
        Get
            Return _owner
        End Get
    End Property

    Private ReadOnly _propertyName As String
    Public ReadOnly Property PropertyName As String
        Get
            Return _propertyName
        End Get
    End Property

    Public Overridable Sub Reset()

    End Sub

    Public Overridable Sub Update()

    End Sub

    Public Overridable Sub Commit()

    End Sub


#End Region

#Region "IDataState implementation"

    Private _dataState As DataState = DataState.Uninitialized
    ''' <summary>
    ''' Indicates the sync status of the object.
    ''' </summary>
    Public Property DataState As DataState
        Get
            Return _dataState
        End Get
        Friend Set(ByVal value As DataState)
            If Not _dataState.Equals(value) Then
                _dataState = value
                OnDataStateChanged(EventArgs.Empty)
                OnPropertyChanged(New PropertyChangedEventArgs("DataState"))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Raised when the DataState property value changed.
    ''' </summary>
    Public Event DataStateChanged As EventHandler

    ''' <summary>
    '''  Raises the DataStateChanged Event.
    ''' </summary>
    ''' <param name="e">Contains event data.</param>
    Protected Overridable Sub OnDataStateChanged(ByVal e As EventArgs)
        RaiseEvent DataStateChanged(Me, e)
    End Sub

#End Region

#Region "IObjectState implementation"

    Private _objectState As ObjectState = ObjectState.Idle
    ''' <summary>
    ''' Indicates whether the object is in the process to load or save.
    ''' </summary>
    ''' 
    Public Property ObjectState As ObjectState
        Get
            Return _objectState
        End Get
        Friend Set(value As ObjectState)
            If Not _objectState.Equals(value) Then
                _objectState = value
                OnObjectStateChanged(EventArgs.Empty)
                OnPropertyChanged(New PropertyChangedEventArgs("ObjectState"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised when the ObjectState property value changed.
    ''' </summary>
    Public Event ObjectStateChanged As EventHandler

    ''' <summary>
    '''  Raises the ObjectStateChanged Event.
    ''' </summary>
    ''' <param name="e">Contains event data.</param>
    Protected Overridable Sub OnObjectStateChanged(ByVal e As EventArgs)
        RaiseEvent ObjectStateChanged(Me, e)
    End Sub


#End Region

#Region "Implementing IObjectState"
    ''' <summary>
    ''' List of actively running DispatcherOperation objects if the AsynchronousObjectState is working.
    ''' </summary>
    Private WithEvents _dispatcherOperations As New ObservableCollection(Of DispatcherOperation)()

    Public ReadOnly Property DispatcherOperations As ObservableCollection(Of DispatcherOperation)
        Get
            Return _dispatcherOperations
        End Get
    End Property

    Protected Sub AddOperation(operation As DispatcherOperation)
        ' The operation goes to the owner first, and the owner passes it up its parent chain.
        ' Then the proxy tracks it itself, so both the proxy and every owner above it show
        ' Working.
        _owner.StartOperation(operation)

        Select Case operation.Status
            Case DispatcherOperationStatus.Pending,
                DispatcherOperationStatus.Executing

                ' add event handler
                AddHandler operation.Completed, AddressOf OnOperationCompleted
                AddHandler operation.Aborted, AddressOf OnOperationAborted

                ' add to collection to keep track when done
                _dispatcherOperations.Add(operation)

                ' set state to Working
                ObjectState = ObjectState.Working
        End Select

    End Sub

    Private Sub OnOperationCompleted(sender As Object, e As EventArgs)

        ' cast sender to strongly typed object
        Dim aSender = DirectCast(sender, DispatcherOperation)

        ' remove event handlers
        RemoveHandler aSender.Completed, AddressOf OnOperationCompleted
        RemoveHandler aSender.Aborted, AddressOf OnOperationAborted

        ' remove from collection
        If _dispatcherOperations.Contains(aSender) Then

            ' remove from collection
            _dispatcherOperations.Remove(aSender)

            ' determine if any more operations
            If _dispatcherOperations.Count = 0 Then

                ' update status to Idle
                ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

    Private Sub OnOperationAborted(sender As Object, e As EventArgs)

        ' cast sender to strongly typed object
        Dim aSender = DirectCast(sender, DispatcherOperation)

        ' remove event handlers
        RemoveHandler aSender.Completed, AddressOf OnOperationCompleted
        RemoveHandler aSender.Aborted, AddressOf OnOperationAborted

        ' remove from collection
        If _dispatcherOperations.Contains(aSender) Then

            ' remove from collection
            _dispatcherOperations.Remove(aSender)

            ' determine if any more operations
            If _dispatcherOperations.Count = 0 Then

                ' update status to Idle
                ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

#End Region

#Region "INotifyPropertyChanged Members"
    ''' <summary>
    ''' Notifies the UI that a property has changed its value. Make sure the UI is updated according to the
    ''' MSAA UI guidelines (disabled controls are deactivated, etc.)
    ''' </summary>        
    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) _
    Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the PropertyChangedEvent, ensuring the execution in the Ui thread.
    ''' </summary>
    ''' <param name="e">Contains event data.</param>
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If Thread.CurrentThread Is Owner.MessagePump.UiDispatcher.Thread Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            ' BeginInvoke only queues the call. The background caller goes on without waiting,
            ' so handlers may run after the caller's later steps.
            Owner.MessagePump.UiDispatcher.BeginInvoke( _
              New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub
#End Region

#Region "IValueProxy implementation"
    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Raises the ValueChanged Event.
    ''' </summary>
    Protected Sub OnValueChanged()
        ' With Async set, the value events are queued to the UI dispatcher even when already
        ' on the UI thread, so they are raised after the current work finishes. Without it
        ' they are raised inline on the calling thread.
        If Owner.Async Then
            Owner.MessagePump.UiDispatcher.BeginInvoke(
                New Action(AddressOf RaiseValueEvents))
        Else
            RaiseValueEvents()
        End If

    End Sub

    Protected Sub RaiseValueEvents()

        If _owner Is Nothing Then Return

        ' Order is the proxy's own "Value" notice, then ValueChanged, then the owner's notice
        ' named after the registered property, so bindings to the owner's property refresh
        ' too.
        OnPropertyChanged(New PropertyChangedEventArgs("Value"))
        RaiseEvent ValueChanged(Me, EventArgs.Empty)

        ' alert any parent object to a property change...
        Owner.OnPropertyChanged(New PropertyChangedEventArgs(PropertyName))

    End Sub
#End Region

#Region "IDisposable Support"
    Private _isDisposed As Boolean = False

    Protected ReadOnly Property IsDisposed As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then

                ' all child objects here...
                For Each operation As DispatcherOperation In _dispatcherOperations
                    RemoveHandler operation.Completed, AddressOf OnOperationCompleted
                    RemoveHandler operation.Aborted, AddressOf OnOperationAborted
                Next
                _dispatcherOperations.Clear()

                If _owner IsNot Nothing Then
                    ' Removing itself detaches the owner's handler. After this, Owner returns
                    ' Nothing.
                    _owner.RemoveProxy(Me)
                    _owner = Nothing
                End If
            End If

        End If
        _isDisposed = True

    End Sub


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Public Overrides Function ToString() As String
        ' Combines the owner's text and the property name. For example, an owner whose
        ' ToString returns "Order" and a property named "Total" give "Order.Total".
        Return _owner.ToString + "." + _propertyName

    End Function

#End Region

End Class
