Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading

''' <summary>
''' Base class for asychronous data objects.
''' </summary>
Public Class AsynchronousDataObject
    Implements INotifyPropertyChanged, IDisposable

    ''' <summary>
    ''' The parent object that owns the current instance.
    ''' </summary>
    Private _parent As AsynchronousDataObject

    ''' <summary>
    ''' Initializes a new instance of the <see cref="AsynchronousDataObject"/> 
    ''' class as a root object.
    ''' </summary>
    ''' <param name="messagePump">The message pump used to synchronize with the UI thread.</param>
    Public Sub New(ByVal messagePump As MessagePump)
        MyBase.New()

        ' A root object has no parent, and every notification reads UiDispatcher through this
        ' pump. The pump must therefore be set before any state or value changes.
        Me._messagePump = messagePump
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="AsynchronousDataObject"/> 
    ''' class as a child object.
    ''' </summary>
    ''' <param name="parent">The parent object that owns the current instance.</param>
    Public Sub New(ByVal parent As AsynchronousDataObject)
        MyBase.New()

        If (parent Is Nothing) Then
            Throw New ArgumentNullException("parent")
        End If

        Me._parent = parent
        ' The child shares the parent's message pump, and the parent link is used only to
        ' forward operations. DataState propagation to the parent still needs a separate
        ' AddChild call.
        Me._messagePump = parent._messagePump
    End Sub

    ''' <summary>
    ''' Gets the parent object that owns the current instance.
    ''' </summary>
    Protected ReadOnly Property Parent() As AsynchronousDataObject
        Get
            Return Me._parent
        End Get
    End Property

    ''' <summary>
    ''' Contains the state type of the type of the data object.
    ''' </summary>
    Private _dataState As DataState = DataState.Uninitialized

    ''' <summary>
    ''' Gets the state type of the type of the data object.
    ''' </summary>
    Public Property DataState() As DataState
        Get
            Return Me._dataState
        End Get
        Private Set(ByVal value As DataState)
            ' The event and the notification are raised only on a real change, and
            ' DataStateChanged always comes before PropertyChanged. Parent and owner handlers
            ' therefore see the new state before any binding does.
            If (Me._dataState <> value) Then
                Me._dataState = value
                Me.OnDataStateChanged(EventArgs.Empty)
                Me.OnPropertyChanged(New PropertyChangedEventArgs("DataState"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises when the data state changed.
    ''' </summary>
    Public Event DataStateChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="DataStateChanged" /> event.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing 
    ''' the event data.</param>
    Protected Overridable Sub OnDataStateChanged(ByVal e As EventArgs)
        RaiseEvent DataStateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Contains the state type of the current object.
    ''' </summary>
    Private _objectState As ObjectState = ObjectState.Idle

    ''' <summary>
    ''' Gets the state type of the current object.
    ''' </summary>
    Public Property ObjectState() As ObjectState
        Get
            Return Me._objectState
        End Get
        Private Set(ByVal value As ObjectState)
            If (Me._objectState <> value) Then
                Me._objectState = value
                Me.OnObjectStateChanged(EventArgs.Empty)
                Me.OnPropertyChanged(New PropertyChangedEventArgs("ObjectState"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises when the current object state changed.
    ''' </summary>
    Public Event ObjectStateChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="ObjectStateChanged" /> event.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the 
    ''' event data.</param>
    Protected Overridable Sub OnObjectStateChanged(ByVal e As EventArgs)
        RaiseEvent ObjectStateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Contains a value indicating whether the data object is asynchronous.
    ''' </summary>
    Private _async As Boolean = True

    ''' <summary>
    ''' Gets or sets a value indicating whether the current data object 
    ''' is asynchonous.
    ''' </summary>
    Public Property Async() As Boolean
        Get
            Return Me._async
        End Get
        Set(ByVal value As Boolean)
            ' As shown here, this flag only decides whether ValueProxy.OnValueChanged queues
            ' its events to the UI thread or raises them inline.
            Me._async = value
        End Set
    End Property

    ''' <summary>
    ''' The message pump associated with the dispatcher object to synchronize.
    ''' </summary>
    Private _messagePump As MessagePump

    ''' <summary>
    ''' Gets the message pump associated with the dispatcher 
    ''' object to synchronize.
    ''' </summary>
    Protected Friend ReadOnly Property MessagePump() As MessagePump
        Get
            Return Me._messagePump
        End Get
    End Property

    ''' <summary>
    ''' Updates the asychronous properties belonging to the current instance.
    ''' </summary>
    Public Sub Update()
        ' Proxies run in registration order. A proxy that adds or removes proxies on this
        ' object during Update, Commit or Reset changes the list while it is being enumerated,
        ' and the loop throws.
        For Each p As ValueProxy In Me._proxies
            p.Update()
        Next
    End Sub

    ''' <summary>
    ''' Commits any changes the user made to the values to these values to
    ''' the source.
    ''' </summary>
    Public Sub CommitChanges()
        For Each p As ValueProxy In Me._proxies
            p.Commit()
        Next
    End Sub

    ''' <summary>
    ''' Resets the data of current instance with the properties' 
    ''' current values.
    ''' </summary>
    Public Sub ResetChanges()
        For Each p As ValueProxy In Me._proxies
            p.Reset()
        Next
    End Sub

    ''' <summary>
    ''' Gets the value wrapped by the specified <see cref="ValueProxy"/> object.
    ''' </summary>
    ''' <typeparam name="T">The type of the value wrapped by the 
    ''' <see cref="ValueProxy"/>.</typeparam>
    ''' <param name="prop">The <see cref="ValueProxy"/> of the property.</param>
    ''' <returns>The value of the property.</returns>
    Protected Function GetValue(Of T)(ByVal prop As ValueProxy) As T
        ' The cast fails with InvalidCastException when T differs from the type used in
        ' RegisterProperty for this proxy. The same rule applies to SetValue.
        Return CType(prop, ValueProxy(Of T)).Value
    End Function

    ''' <summary>
    ''' Sets the value to the specified property.
    ''' </summary>
    ''' <typeparam name="T">The type of the <paramref name="value"/>.</typeparam>
    ''' <param name="prop">The <see cref="ValueProxy"/> of the property.</param>
    ''' <param name="value">The new value.</param>
    Protected Sub SetValue(Of T)(ByVal prop As ValueProxy, _
                                 ByVal value As T)

        CType(prop, ValueProxy(Of T)).Value = value
    End Sub

    ''' <summary>
    ''' Registers a property belonging to current object.
    ''' </summary>
    ''' <typeparam name="T">The type of the property value.</typeparam>
    ''' <param name="propertyName">The name of the property.</param>
    ''' <param name="defaultValue">The default value of the property.</param>
    ''' <param name="getMethod">A method delegate for getting the 
    ''' value of the property.</param>
    ''' <param name="setMethod">A method delegate for setting the 
    ''' value to the property.</param>
    ''' <param name="updateMethod">A method delegate invoked when
    ''' the value is updated.</param>
    ''' <param name="equalsMethod">A method delegate for comparing
    ''' two values.</param>
    ''' <param name="disposeMethod">A method delegate for disposing
    ''' the value.</param>
    ''' <returns><see cref="ValueProxy"/></returns>
    Protected Function RegisterProperty(Of T) _
        (ByVal propertyName As String, _
         ByVal defaultValue As T, _
         ByVal getMethod As System.Func(Of FetchOperationResult(Of T)), _
         Optional ByVal setMethod As System.Func(Of T, Boolean) = Nothing, _
         Optional ByVal updateMethod As System.Action(Of T) = Nothing, _
         Optional ByVal equalsMethod As System.Func(Of T, T, Boolean) = Nothing, _
         Optional ByVal disposeMethod As System.Action(Of T) = Nothing) As ValueProxy

        Dim prop As New ValueProxy(Of T)(Me, propertyName, defaultValue, _
                                       getMethod, setMethod, updateMethod, _
                                       equalsMethod, disposeMethod)
        ' AddProxy does not check for duplicates. Adding one proxy twice lists it twice and
        ' subscribes its handler twice, so Update, Commit and Reset run on it twice.
        Me.AddProxy(prop)
        Return prop
    End Function

    ''' <summary>
    ''' Adds a child object to the list of children.
    ''' </summary>
    ''' <param name="child">The child object to add.</param>
    Public Sub AddChild(ByVal child As AsynchronousDataObject)
        If Me._children.Contains(child) _
           = False Then
            AddHandler child.DataStateChanged, _
                AddressOf Me.OnChildDataStateChanged
            Me._children.Add(child)
            ' Calling the handler directly brings this object's state in line with the child's
            ' current state right away, instead of waiting for the child's next change. A
            ' child that is already in the list is ignored, so its handler is never subscribed
            ' twice.
            Me.OnChildDataStateChanged(child, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Removes a child object from the list of children.
    ''' </summary>
    ''' <param name="child">The child object to remove.</param>
    Public Sub RemoveChild(ByVal child As AsynchronousDataObject)
        If Me._children.Contains(child) Then
            ' Removing a child does not recompute this object's DataState. The state set while
            ' the child was present stays until another child or proxy event arrives.
            RemoveHandler child.DataStateChanged, _
                AddressOf Me.OnChildDataStateChanged
            Me._children.Remove(child)
        End If
    End Sub

    ''' <summary>
    ''' Contains the list of children.
    ''' </summary>
    Private _children As New List(Of AsynchronousDataObject)

    ''' <summary>
    ''' Adds a proxy object to the list of proxies.
    ''' </summary>
    ''' <param name="p">The proxy object to add.</param>
    Public Sub AddProxy(ByVal p As ValueProxy)
        AddHandler p.DataStateChanged, _
            AddressOf Me.OnProxyDataStateChanged
        Me._proxies.Add(p)
    End Sub

    ''' <summary>
    ''' Removes a proxy object from the list of proxies.
    ''' </summary>
    ''' <param name="p">The proxy object to remove.</param>
    Public Sub RemoveProxy(ByVal p As ValueProxy)
        If Me._proxies.Contains(p) Then
            RemoveHandler p.DataStateChanged, _
                AddressOf Me.OnProxyDataStateChanged
            Me._proxies.Remove(p)
        End If
    End Sub

    ''' <summary>
    ''' Contains the list of proxies.
    ''' </summary>
    Private _proxies As New List(Of ValueProxy)

    ''' <summary>
    ''' Raises when the value of a property changed.
    ''' </summary>
    Public Event PropertyChanged As _
        PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    '''  Raises the <see cref="E:PropertyChanged" /> event.
    ''' </summary>
    ''' <param name="e">The <see cref="System.ComponentModel.PropertyChangedEventArgs"/> 
    ''' instance containing the event data.</param>
    Protected Friend Overridable Sub OnPropertyChanged _
        (ByVal e As PropertyChangedEventArgs)

        If (Thread.CurrentThread Is _
            Me._messagePump.UiDispatcher.Thread) Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            ' Invoke waits until the UI thread has run the call. The delegate points back at
            ' this method, so the thread check runs again there and takes the raising branch.
            ' The calling thread stays blocked until every PropertyChanged handler has
            ' returned.
            Me._messagePump.UiDispatcher.Invoke( _
                New Action(Of PropertyChangedEventArgs) _
                    (AddressOf Me.OnPropertyChanged), New Object() {e})
        End If
    End Sub

    ''' <summary>
    ''' Handles the <c>DataStateChanged</c> event of a child object.
    ''' </summary>
    ''' <param name="sender">The originator of the event.</param>
    ''' <param name="e">An <see cref="T:System.EventArgs"/> 
    ''' that contains the event data.</param>
    Protected Overridable Sub OnChildDataStateChanged _
        (ByVal sender As Object, ByVal e As EventArgs)

        Dim c As AsynchronousDataObject = CType(sender, AsynchronousDataObject)
        ' An uninitialized child leaves this object's state unchanged. A child changed by the
        ' user marks this object ChangedByUser at once. A proxy of this object that is
        ' ChangedByUser keeps it ChangedByUser when a child becomes up to date.
        Select Case c.DataState
            Case Library.DataState.Uninitialized
            Case Library.DataState.ChangedByUser
                Me.DataState = Library.DataState.ChangedByUser
            Case Library.DataState.UpToDateWithSource
                ' The child has just updated itself and has gotten the 'DataState.UpToDateWithSource'
                ' State, but if some other children are out of date, the current object
                ' stays out of sync as well.
                Dim q = _
                  From child As AsynchronousDataObject In Me._children _
                  Where _
                     Not child.DataState = _
                     DataState.UpToDateWithSource _
                  Select child

                ' The sender is itself up to date, so only the other children can block.
                ' Example: three children, two up to date and one uninitialized, give a count
                ' of 1 and the state does not change.
                If q.Count = 0 AndAlso _
                    Not Me._proxies.Any(Function(p) p.DataState = DataState.ChangedByUser) Then
                    Me.DataState = Library.DataState.UpToDateWithSource
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Handles the <c>DataStateChanged</c> event of a proxy object.
    ''' </summary> 
    ''' <param name="sender">The originator of the event.</param>
    ''' <param name="e">An <see cref="T:System.EventArgs"/> 
    ''' that contains the event data.</param>
    Protected Overridable Sub OnProxyDataStateChanged _
        (ByVal sender As Object, ByVal e As EventArgs)

        Dim p As ValueProxy = CType(sender, ValueProxy)
        ' Proxy states count differently from child states. One uninitialized proxy makes the
        ' owner Uninitialized. The owner returns to UpToDateWithSource when no proxy is
        ' ChangedByUser, even if other proxies are still uninitialized.
        Select Case p.DataState
            Case Library.DataState.Uninitialized
                Me.DataState = Library.DataState.Uninitialized
            Case Library.DataState.ChangedByUser
                Me.DataState = Library.DataState.ChangedByUser
            Case Library.DataState.UpToDateWithSource
                ' The value just updated itself and has gotten the 
                ' 'DataState.UpToDateWithSource' State, but if some
                ' other values or children are changed by the user, the owner
                ' object stays out of sync as well.
                Dim q = _
                  From p2 As ValueProxy In Me._proxies _
                  Where _
                     p2.DataState = _
                     DataState.ChangedByUser _
                  Select p2

                If q.Count = 0 AndAlso _
                    Not Me._children.Any(Function(c) c.DataState = DataState.ChangedByUser) Then
                    Me.DataState = Library.DataState.UpToDateWithSource
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Contains the list of dispatch operations.
    ''' </summary>
    Private WithEvents _dispatchOperations As New List(Of DispatcherOperation)

    ''' <summary>
    ''' Starts the operation.
    ''' </summary>
    ''' <param name="operation">The <see cref="DispatcherOperation"/> which 
    ''' invokes the method to run.</param>
    Friend Sub StartOperation(ByVal operation As DispatcherOperation)
        ' The operation is passed up first, so every ancestor also tracks it and reports
        ' Working until it finishes. Each level subscribes its own Completed and Aborted
        ' handlers.
        If (Not Me._parent Is Nothing) Then
            Me._parent.StartOperation(operation)
        End If

        ' Only operations still pending or executing are tracked. An operation that already
        ' completed or was aborted adds no handlers and leaves ObjectState unchanged, because
        ' its events would never come to return the state to Idle.
        Select Case operation.Status
            Case DispatcherOperationStatus.Pending, _
                 DispatcherOperationStatus.Executing

                AddHandler operation.Completed, _
                    AddressOf Me.OnOperationCompleted
                AddHandler operation.Aborted, _
                    AddressOf Me.OnOperationAborted
                Me._dispatchOperations.Add(operation)
                ' This may run on a background thread. The resulting PropertyChanged is
                ' marshalled to the UI thread by OnPropertyChanged.
                Me.ObjectState = ObjectState.Working
        End Select
    End Sub

    ''' <summary>
    ''' Handles the <c>Completed</c> event of a <see cref="DispatcherOperation"/>.
    ''' </summary>
    ''' <param name="sender">The originator of the event.</param>
    ''' <param name="e">An <see cref="T:System.EventArgs"/> 
    ''' that contains the event data.</param>
    Private Sub OnOperationCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Dim operation As DispatcherOperation _
            = CType(sender, DispatcherOperation)

        RemoveHandler operation.Completed, _
            AddressOf Me.OnOperationCompleted
        RemoveHandler operation.Aborted, _
            AddressOf Me.OnOperationAborted

        ' Both handlers unsubscribe from both events first, so an operation ends its tracking
        ' only once, whether it completed or was aborted. The Contains check makes a second
        ' call for the same operation a no-op.
        If Me._dispatchOperations.Contains(operation) Then
            Me._dispatchOperations.Remove(operation)
            ' ObjectState goes back to Idle only when the last tracked operation ends.
            ' Example: two pending operations, the first completes, and the count of 1 keeps
            ' the state at Working.
            If Me._dispatchOperations.Count = 0 Then
                Me.ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the <c>Aborted</c> event of a <see cref="DispatcherOperation"/>.
    ''' </summary>
    ''' <param name="sender">The originator of the event.</param>
    ''' <param name="e">An <see cref="T:System.EventArgs"/> 
    ''' that contains the event data.</param>
    Private Sub OnOperationAborted(ByVal sender As Object, ByVal e As EventArgs)
        Dim operation As DispatcherOperation _
            = CType(sender, DispatcherOperation)

        RemoveHandler operation.Completed, _
            AddressOf Me.OnOperationCompleted
        RemoveHandler operation.Aborted, _
            AddressOf Me.OnOperationAborted

        If Me._dispatchOperations.Contains(operation) Then
            Me._dispatchOperations.Remove(operation)
            If Me._dispatchOperations.Count = 0 Then
                Me.ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Contains a value indicating whether this object is disposed.
    ''' </summary>
    Private _isDisposed As Boolean = False

    ''' <summary>
    ''' Gets a value indicating whether this instance is disposed.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is disposed; otherwise, <c>false</c>.
    ''' </value>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me._isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Releases the resources used by the <see cref="AsynchronousDataObject"/>.
    ''' </summary>
    ''' <param name="disposing"><c>true</c> to release managed resources.</param>
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._isDisposed Then
            ' Both loops walk ToArray copies because RemoveChild and RemoveProxy remove
            ' entries from the lists being walked. Children and proxies are only detached
            ' here, not disposed, and the message pump is left as it is.
            If disposing Then
                ' free managed resources
                For Each child As AsynchronousDataObject In Me._children.ToArray
                    Me.RemoveChild(child)
                Next

                For Each prop As ValueProxy In Me._proxies.ToArray
                    Me.RemoveProxy(prop)
                Next
            End If
        End If
        ' Later calls skip the cleanup block, so disposing twice detaches nothing more.
        Me._isDisposed = True
    End Sub

    ''' <summary>
    ''' Releases all resources used by the <see cref="AsynchronousDataObject"/> object.
    ''' </summary>
    ''' <remarks>Call <see cref="Dispose"/> when you are 
    ''' finished using the <see cref="AsynchronousDataObject"/>. 
    ''' The <see cref="Dispose"/> method leaves the 
    ''' <see cref="AsynchronousDataObject"/> in an unusable 
    ''' state. After calling <see cref="Dispose"/>,
    ''' you must release all references to the 
    ''' <see cref="AsynchronousDataObject"/> 
    ''' so the garbage collector can reclaim the memory that
    ''' the <see cref="AsynchronousDataObject"/> was occupying.</remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class

''' <summary>
''' Represents an asynchronous value.
''' </summary>
Public Class ValueProxy
    Implements INotifyPropertyChanged, _
               IDisposable

    ''' <summary>
    ''' Contains the owner object that owns the current instance.
    ''' </summary>
    Private _owner As AsynchronousDataObject

    ''' <summary>
    ''' Contains the name of the data object which are currently proxied.
    ''' </summary>
    Private _propertyName As String

    ''' <summary>
    ''' Contains the state type of the type of the data object.
    ''' </summary>
    Private _dataState As DataState = DataState.Uninitialized

    ''' <summary>
    ''' Raises when the data state changed.
    ''' </summary>
    Public Event DataStateChanged As EventHandler

    ''' <summary>
    ''' Contains the state type of the current object.
    ''' </summary>
    Private _objectState As ObjectState = ObjectState.Idle

    ''' <summary>
    ''' Raises when the current object state changed.
    ''' </summary>
    Public Event ObjectStateChanged As EventHandler

    ''' <summary>
    ''' Contains the collection of operations.
    ''' </summary>
    Private WithEvents _dispatcherOperations _
        As New System.Collections.ObjectModel.ObservableCollection(Of DispatcherOperation)

    ''' <summary>
    ''' Raises when the value of a property changed.
    ''' </summary>
    Public Event PropertyChanged As _
        PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Contains a value indicating whether this object is disposed.
    ''' </summary>
    Private _isDisposed As Boolean = False

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ValueProxy" /> class.
    ''' </summary>
    ''' <param name="owner">The data object that owns the property.</param>
    ''' <param name="propertyName">The name of the property</param>
    Protected Sub New(ByVal owner As AsynchronousDataObject, _
                      ByVal propertyName As String)

        MyBase.New()
        Me._owner = owner
        Me._propertyName = propertyName
    End Sub

    ''' <summary>
    ''' Gets the data object which is proxied by current <see cref="ValueProxy"/> object.
    ''' </summary>
    Public ReadOnly Property Owner() As AsynchronousDataObject
        Get
            Return Me._owner
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the data object which is proxied by current <see cref="ValueProxy"/> object.
    ''' </summary>
    Public ReadOnly Property PropertyName() As String
        Get
            Return Me._propertyName
        End Get
    End Property

    ''' <summary>
    ''' When implemented in a derived class, resets the data of the current instance with the
    ''' properties' current values.
    ''' </summary>
    Public Overridable Sub Reset()

    End Sub

    ''' <summary>
    ''' When implemented in a derived class, updates the value.
    ''' </summary>
    Public Overridable Sub Update()

    End Sub

    ''' <summary>
    ''' When implemented in a derived class, commits any changes the user made to the 
    ''' values to these values to the source.
    ''' </summary>
    Public Overridable Sub Commit()

    End Sub

    ''' <summary>
    ''' Gets the state type of the type of the data object.
    ''' </summary>
    Public Property DataState() As DataState
        Get
            Return Me._dataState
        End Get
        Friend Set(ByVal value As DataState)
            If (Not Me._dataState.Equals(value)) Then
                Me._dataState = value
                Me.OnDataStateChanged(EventArgs.Empty)
                Me.OnPropertyChanged(New PropertyChangedEventArgs("DataState"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises the <see cref="DataStateChanged" /> event.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the 
    ''' event data.</param>
    Protected Overridable Sub OnDataStateChanged(ByVal e As EventArgs)
        RaiseEvent DataStateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Gets the state type of the current object.
    ''' </summary>
    Public Property ObjectState() As ObjectState
        Get
            Return Me._objectState
        End Get
        Friend Set(ByVal value As ObjectState)
            If (Not Me._objectState.Equals(value)) Then
                Me._objectState = value
                Me.OnObjectStateChanged(EventArgs.Empty)
                Me.OnPropertyChanged( _
                    New PropertyChangedEventArgs("ObjectState"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raises the <see cref="ObjectStateChanged" /> event.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the 
    ''' event data.</param>
    Protected Overridable Sub OnObjectStateChanged(ByVal e As EventArgs)
        RaiseEvent ObjectStateChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Gets the collection of <see cref="DispatcherOperation"/> for method invocation and 
    ''' evaluate operation status.
    ''' </summary>
    Public ReadOnly Property DispatcherOperations() _
        As System.Collections.ObjectModel. _
           ObservableCollection(Of DispatcherOperation)

        Get
            Return Me._dispatcherOperations
        End Get
    End Property

    ''' <summary>
    ''' Adds the specified <see cref="DispatcherOperation"/> to the current instance.
    ''' </summary>
    ''' <param name="operation">The <see cref="DispatcherOperation"/> which 
    ''' invokes the method to run.</param>
    Protected Sub AddOperation(ByVal operation As DispatcherOperation)
        ' The owner chain records the operation before the proxy does, so the owner is already
        ' Working when the proxy's ObjectState changes.
        Me._owner.StartOperation(operation)

        Select Case operation.Status
            Case DispatcherOperationStatus.Pending, _
                 DispatcherOperationStatus.Executing
                AddHandler operation.Completed, _
                    AddressOf Me.OnOperationCompleted

                AddHandler operation.Aborted, _
                    AddressOf Me.OnOperationAborted

                Me._dispatcherOperations.Add(operation)
                Me.ObjectState = _
                    ObjectState.Working
        End Select
    End Sub

    ''' <summary>
    ''' Handles the <c>Completed</c> event of a <see cref="DispatcherOperation"/>.
    ''' </summary>
    ''' <param name="sender">The originator of the event.</param>
    ''' <param name="e">An <see cref="T:System.EventArgs"/> 
    ''' that contains the event data.</param>
    Private Sub OnOperationCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Dim operation As DispatcherOperation _
            = CType(sender, DispatcherOperation)

        RemoveHandler operation.Completed, _
            AddressOf Me.OnOperationCompleted
        RemoveHandler operation.Aborted, _
            AddressOf Me.OnOperationAborted

        If Me._dispatcherOperations.Contains(operation) Then
            Me._dispatcherOperations.Remove(operation)
            If Me._dispatcherOperations.Count = 0 Then
                Me.ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the <c>Aborted</c> event of a <see cref="DispatcherOperation"/>.
    ''' </summary>
    ''' <param name="sender">The originator of the event.</param>
    ''' <param name="e">An <see cref="T:System.EventArgs"/> 
    ''' that contains the event data.</param>
    Private Sub OnOperationAborted(ByVal sender As Object, ByVal e As EventArgs)
        Dim operation As DispatcherOperation _
            = CType(sender, DispatcherOperation)

        RemoveHandler operation.Completed, _
            AddressOf Me.OnOperationCompleted
        RemoveHandler operation.Aborted, _
            AddressOf Me.OnOperationAborted

        If Me._dispatcherOperations.Contains(operation) Then
            Me._dispatcherOperations.Remove(operation)
            If Me._dispatcherOperations.Count = 0 Then
                Me.ObjectState = ObjectState.Idle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raises the <see cref="PropertyChanged" /> event.
    ''' </summary>
    ''' <param name="e">The <see cref="System.ComponentModel.PropertyChangedEventArgs"/> 
    ''' instance containing the event data.</param>
    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If Me.Owner.MessagePump.UiDispatcher.Thread Is _
            Thread.CurrentThread Then

            RaiseEvent PropertyChanged(Me, e)
        Else
            ' BeginInvoke only queues the call and returns at once. Unlike the owner's
            ' version, the background thread does not wait, and the event reaches handlers
            ' later on the UI thread.
            Me.Owner.MessagePump.UiDispatcher.BeginInvoke( _
                New Action(Of PropertyChangedEventArgs) _
                    (AddressOf Me.OnPropertyChanged), New Object() {e})
        End If
    End Sub

    ''' <summary>
    ''' Raises when the value of the current <see cref="ValueProxy"/> changed.
    ''' </summary>
    Public Event ValueChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="ValueChanged"/> event.
    ''' </summary>
    Protected Sub OnValueChanged()
        ' When Async is True, all three value notifications are queued to the UI thread and
        ' arrive after this method returns. When it is False, they are raised in order before
        ' it returns, and OnPropertyChanged still marshals each PropertyChanged to the UI
        ' thread.
        If Me.Owner.Async Then
            ' Fire these events asynchronously on the UI thread
            Me.Owner.MessagePump.UiDispatcher.BeginInvoke( _
                New System.Action(AddressOf Me.RaiseValueEvents))
        Else
            Me.RaiseValueEvents()
        End If
    End Sub

    ''' <summary>
    ''' Raises other events when the value of the property has been Changed.
    ''' </summary>
    Protected Sub RaiseValueEvents()
        ' A proxy disposed before its queued call runs has no owner left to notify.
        If Me._owner Is Nothing Then Return

        ' Order is fixed: the proxy's own "Value" notification, then ValueChanged, then the
        ' owner's notification. The owner's notification carries PropertyName, so the name
        ' given to RegisterProperty must match the owner's public property name for bindings
        ' on the owner to refresh.
        Me.OnPropertyChanged( _
            New PropertyChangedEventArgs("Value"))
        RaiseEvent ValueChanged(Me, EventArgs.Empty)

        Me.Owner.OnPropertyChanged(New PropertyChangedEventArgs(Me.PropertyName))
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether this instance is disposed.
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if this instance is disposed; otherwise, <c>false</c>.
    ''' </value>
    Protected ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me._isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Releases the resources used by the <see cref="ValueProxy"/>.
    ''' </summary>
    ''' <param name="disposing"><c>true</c> to release managed resources.</param>
    Protected Overloads Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._isDisposed Then
            If disposing Then
                ' free managed resources
                For Each operation As DispatcherOperation In Me._dispatcherOperations
                    RemoveHandler operation.Completed, _
                        AddressOf Me.OnOperationCompleted
                    RemoveHandler operation.Aborted, _
                        AddressOf Me.OnOperationAborted
                Next
                Me._dispatcherOperations.Clear()

                If Not Me._owner Is Nothing Then
                    ' Removes the definition from the object.
                    Me._owner.RemoveProxy(Me)
                    ' After disposal Owner is Nothing. OnPropertyChanged, OnValueChanged and
                    ' ToString all go through Owner and must not be called on a disposed
                    ' proxy.
                    Me._owner = Nothing
                End If

            End If
        End If
        ' The flag is set even on repeated calls. Only the first call detaches the proxy from
        ' its owner.
        Me._isDisposed = True
    End Sub

    ''' <summary>
    ''' Releases all resources used by the <see cref="ValueProxy"/> object.
    ''' </summary>
    ''' <remarks>Call <see cref="Dispose"/> when you are 
    ''' finished using the <see cref="ValueProxy"/>. 
    ''' The <see cref="Dispose"/> method leaves the 
    ''' <see cref="ValueProxy"/> in an unusable 
    ''' state. After calling <see cref="Dispose"/>,
    ''' you must release all references to the 
    ''' <see cref="ValueProxy"/> 
    ''' so the garbage collector can reclaim the memory that
    ''' the <see cref="ValueProxy"/> was occupying.</remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overrides Function ToString() As String
        ' Example: an owner whose ToString returns "Customer" and a property named "Name" give
        ' "Customer.Name".
        Return Me.Owner.ToString & "." & Me.PropertyName
    End Function
End Class
