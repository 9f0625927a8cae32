' Caches one property of an AsynchronousDataObject owner and keeps it in step with a data source
' through get, set, update, equality and dispose delegates, which default to this class's
' overridable methods. Reading Value while it is uninitialized starts a fetch, run inline or
' posted to the owner's MessagePump when Owner.Async. The result stores the value, records an
' error, or names another proxy that must load first. Setting Value records a user change that
' Commit writes through the set delegate. Each change to the cached value recomputes DataState
' against the original.
Imports System.Diagnostics
Imports System.Windows.Threading.DispatcherOperation
Imports SolbeLia.Library.Diagnostics

Public Class ValueProxy(Of T)
    Inherits ValueProxy

    ''' <summary>
    ''' Each delegate starts as the method of the same role and is replaced by any non-null delegate
    ''' given to the constructor.
    ''' </summary>
    Private _getMethod As Func(Of FetchOperationResult(Of T)) = AddressOf GetValue
    Private _setMethod As Func(Of T, Boolean) = AddressOf SetValue
    Private _updateMethod As Action(Of T) = AddressOf UpdateCachedValue
    Private _equalsMethod As Func(Of T, T, Boolean) = AddressOf AreEqual
    Private _disposeMethod As Action(Of T) = AddressOf DisposeValue
    Private _dispatcherOperations As New List(Of Windows.Threading.DispatcherOperation)
    ''' <summary>
    ''' Holds Value at Commit time; it becomes the original only on a successful write, so an edit
    ''' made while an async write runs still shows as a change.
    ''' </summary>
    Private _committedValue As T

    Protected Friend Sub New(owner As AsynchronousDataObject, propertyName As String, initialValue As T, Optional getMethod As Func(Of FetchOperationResult(Of T)) = Nothing, Optional setMethod As Func(Of T, Boolean) = Nothing, Optional updateMethod As Action(Of T) = Nothing, Optional equalsMethod As Func(Of T, T, Boolean) = Nothing, Optional disposeMethod As Action(Of T) = Nothing)
        MyBase.New(owner, propertyName)

        Me.OriginalValue = initialValue
        Me.CachedValue = initialValue
        ' Set after CachedValue, whose setter has just computed a state from two equal values, so
        ' the first Value read fetches; that computation used the default AreEqual because the
        ' overrides are applied below.
        Me.DataState = DataState.Uninitialized

        ' Handle all the method overrides if we have them
        If getMethod IsNot Nothing Then _getMethod = getMethod
        If setMethod IsNot Nothing Then _setMethod = setMethod
        If updateMethod IsNot Nothing Then _updateMethod = updateMethod
        If equalsMethod IsNot Nothing Then _equalsMethod = equalsMethod
        If disposeMethod IsNot Nothing Then _disposeMethod = disposeMethod
    End Sub

    ''' <summary>
    ''' Receives the value that a fetch replaced, after the new value is cached, so a subclass can
    ''' release it.
    ''' </summary>
    Protected Overridable Sub DisposeValue(value As T)
        ' Do nothing in base class
    End Sub

    Protected Overridable Function GetValue() As FetchOperationResult(Of T)
        ' Do nothing in base class
    End Function
    Public Overridable Function SetValue(newValue As T) As Boolean
        ' Do nothing in base class
        Return True
    End Function
    ''' <summary>
    ''' A fetch applies this through the UI dispatcher's Invoke, so the cache and the events its
    ''' change causes update on the UI thread.
    ''' </summary>
    Protected Overridable Sub UpdateCachedValue(newValue As T)
        CachedValue = newValue
    End Sub
    ''' <summary>
    ''' Two Nothing values are equal, otherwise value1.Equals decides; any other case returns the
    ''' function's default False, for example Nothing against 5.
    ''' </summary>
    Protected Overridable Function AreEqual(value1 As T, value2 As T) As Boolean
        If value1 Is Nothing Then
            If value2 Is Nothing Then Return True
        ElseIf value1.Equals(value2) Then
            Return True
        End If
    End Function

    Private WithEvents _fetchOperation As Windows.Threading.DispatcherOperation
    Private WithEvents _writeOperation As Windows.Threading.DispatcherOperation
    Private _cachedValue As T
    Private _originalValue As T

    Protected Property CachedValue() As T
        Get
            Return _cachedValue
        End Get
        Private Set(value As T)
            _cachedValue = value
            UpdateDataState()
        End Set
    End Property

    ''' <summary>
    ''' Last value known to match the source: taken from a fetch that completes while the proxy is
    ''' uninitialized, and from each successful commit.
    ''' </summary>
    Private Property OriginalValue() As T
        Get
            Return _originalValue
        End Get
        Set(value As T)
            _originalValue = value
        End Set
    End Property

    ''' <summary>
    ''' A read that starts a fetch returns the current cache at once; in async mode that is the
    ''' initial or previous value until the fetch completes. An equal assignment does nothing.
    ''' </summary>
    Public Property Value() As T
        Get
            If IsDisposed = False And Me.DataState = DataState.Uninitialized Then
                FetchValue
            End If
            Return CachedValue
        End Get
        Set(ByVal value As T)
            If AreEqual(CachedValue, value) = False Then
                CachedValue = value
                RaiseValueEvents()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reverts only pending user edits; going through Value raises the same events as an edit and
    ''' brings DataState back to UpToDateWithSource.
    ''' </summary>
    Public Overrides Sub Reset()
        MyBase.Reset()

        If Me.DataState = DataState.ChangedByUser Then
            Value = OriginalValue
        End If
    End Sub
    ''' <summary>
    ''' Marking the proxy uninitialized first makes the fetched value the new original and lets it
    ''' replace the cache, discarding any pending user edit.
    ''' </summary>
    Public Overrides Sub Update()
        MyBase.Update()

        DataState = DataState.Uninitialized
        FetchValue()
    End Sub
    ''' <summary>
    ''' Writes only pending user edits; async mode posts the set delegate and finishes in
    ''' _writeOperation_Completed, while sync mode finishes inline.
    ''' </summary>
    Public Overrides Sub Commit()
        If IsDisposed Then Return
        MyBase.Commit()

        ' Only commit value if it is not in sync with server
        If DataState = DataState.ChangedByUser Then
            _committedValue = Me.Value
            If Owner.Async Then
                _writeOperation = Owner.MessagePump.BeginInvoke(_setMethod, New Object() {Me.Value}, "Committing " & Me.ToString)
                AddOperation(_writeOperation)
            Else
                Dim r As Boolean = _setMethod.Invoke(Me.Value)
                CompleteWriteOperation(r)
            End If
        End If
    End Sub

    Private Sub _writeOperation_Completed(sender As Object, e As EventArgs) Handles _writeOperation.Completed
        ' A proxy disposed meanwhile has no owner to report to.
        If IsDisposed Then Return
        ' Get result and cleanup
        Dim r = CType(_writeOperation.Result, Boolean)
        _writeOperation = Nothing

        CompleteWriteOperation(r)
    End Sub
    ''' <summary>
    ''' A failed write changes nothing and leaves the proxy ChangedByUser for a later Commit; on
    ''' success DataState becomes UpToDateWithSource unless Value has changed again since the
    ''' commit.
    ''' </summary>
    Private Sub CompleteWriteOperation(result As Boolean)
        If result Then
            OriginalValue = _committedValue
            UpdateDataState()
        End If
    End Sub

    ''' <summary>
    ''' Sync mode completes inline; async mode posts the get delegate and receives the result in
    ''' _fetchOperation_Completed on the worker thread.
    ''' </summary>
    Protected Sub FetchValue()
        If IsDisposed Then Return

        StructuredTraceSource.Instance.Enter()
        If Owner.Async Then
            If _fetchOperation Is Nothing Then
                Trace.WriteLine(String.Format("Starting fetch operation {0}.{1}", Owner, PropertyName))
                _fetchOperation = Owner.MessagePump.BeginInvoke(_getMethod, "Fetching " & Me.ToString)
                AddOperation(_fetchOperation)
            End If
        Else
            Dim r As FetchOperationResult(Of T) = _getMethod.Invoke()
            CompleteFetchOperation(r)
        End If
        StructuredTraceSource.Instance.Leave()
    End Sub

    Private Sub _fetchOperation_Completed(sender As Object, e As EventArgs) Handles _fetchOperation.Completed
        If IsDisposed Then Return
        StructuredTraceSource.Instance.Enter()
        ' Get result and cleanup
        Dim r As FetchOperationResult(Of T) = _fetchOperation.Result
        ' Cleared before processing, so an Update triggered from CompleteFetchOperation can post a
        ' fresh fetch.
        _fetchOperation = Nothing

        CompleteFetchOperation(r)
        StructuredTraceSource.Instance.Leave()
    End Sub

    ''' <summary>
    ''' The proxy this one waits on; WithEvents lets its DataStateChanged resume this fetch, and
    ''' setting the field to Nothing detaches that handler.
    ''' </summary>
    Private WithEvents _proxyToWaitFor As ValueProxy
    Private Sub CompleteFetchOperation(result As FetchOperationResult(Of T))
        ' Process result
        Select Case result.Result
            Case OperationResult.Exception
                Trace.WriteLine(String.Format("Fetch operation failed, reason={0}", result.ThrownException.Message))
                Me.DataState = DataState.Error
            Case OperationResult.WaitingForAnotherProxy
                ' Let's pick up any changes from the dependent proxy
                Select Case result.ProxyToWait.DataState
                    Case DataState.Uninitialized
                        Trace.WriteLine(String.Format("Dependent proxy {0}.{1} not ready, updating...", result.ProxyToWait.Owner, result.ProxyToWait.PropertyName))
                        _proxyToWaitFor = result.ProxyToWait
                        _proxyToWaitFor.Update()
                    Case DataState.Error
                        Me.DataState = DataState.Error
                    Case Else
                        ' Need to schedule the data fetch again
                        Update()
                End Select

            Case OperationResult.Success
                Trace.WriteLine(String.Format("Fetch operation completed successfully"))
                ' Skipped when the user edited Value during an async fetch. For example, with
                ' initial 0, a user setting of 5 and a source value of 7, DataState is
                ' ChangedByUser, so the original stays 0 and Value stays 5.
                If Me.DataState = DataState.Uninitialized Then
                    OriginalValue = result.Value
                End If

                ' get old value
                Dim oldValue = CachedValue
                Dim equal As Boolean = _equalsMethod.Invoke(oldValue, result.Value)
                If equal Then
                    ' Value did not change, but data could not have been changed by user, so we need to still use this data
                    If Me.DataState = DataState.Uninitialized Then
                        Me.DataState = DataState.UpToDateWithSource
                    End If
                ElseIf Me.DataState <> DataState.ChangedByUser Then
                    ' Data is now changed
                    If _updateMethod Is Nothing Then
                        CachedValue = result.Value
                    Else
                        ' Waits until the UI thread has applied the value; the default update
                        ' method recomputes DataState, which gives UpToDateWithSource after a
                        ' first load because the original was just set to the same value.
                        Owner.MessagePump.UiDispatcher.Invoke(_updateMethod, New Object() {result.Value})
                    End If

                    If _disposeMethod IsNot Nothing Then _disposeMethod.Invoke(oldValue)

                    OnValueChanged()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' A dependency that is still uninitialized is refreshed again; an error spreads to this proxy;
    ''' any loaded state drops the dependency and refetches this proxy.
    ''' </summary>
    Private Sub _proxyToWaitFor_DataStateChanged(sender As Object, e As EventArgs) Handles _proxyToWaitFor.DataStateChanged
        Dim p = _proxyToWaitFor
        Select Case p.DataState
            Case DataState.Uninitialized
                p.Update()
            Case DataState.Error
                Me.DataState = DataState.Error
                _proxyToWaitFor = Nothing
            Case Else
                _proxyToWaitFor = Nothing
                Update()
        End Select
    End Sub

    Private Sub UpdateDataState()
        If _equalsMethod.Invoke(OriginalValue, CachedValue) Then
            DataState = SolbeLia.Library.DataState.UpToDateWithSource
        Else
            DataState = SolbeLia.Library.DataState.ChangedByUser
        End If
    End Sub

End Class
