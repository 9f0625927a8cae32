' Exposes issue lookup, worklog add, delete, update and list operations of a remote SOAP service
' as methods on the client proxy. Each operation except getWorklogs comes in three calling styles:
' a blocking call, a Begin/End pair built on IAsyncResult, and an event-based Async overload whose
' completion raises a Completed event. Every style packs the arguments into an Object array in the
' order the service expects and names the remote operation by string, and methods that return data
' read element 0 of the result array as the typed value. The event-based path relies on
' per-operation delegate fields that are created on first use, plus Completed events that fire
' only when a handler is attached. Delete and update operations return nothing, so their events
' carry only error, cancellation and user state.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Completion callback for the progressWorkflowAction asynchronous call: InvokeAsync passes it
    ''' an InvokeCompletedEventArgs typed as Object, which it unwraps and re-raises as that
    ''' operation's typed Completed event.
    ''' </summary>
    Private Sub OnprogressWorkflowActionOperationCompleted(ByVal arg As Object)
        ' The event's backing field is Nothing when no handler is attached. In that case the
        ' callback does nothing, the outcome is dropped, and no event-args object is built.
        If (Not (Me.progressWorkflowActionCompletedEvent) Is Nothing) Then
            ' The direct cast depends on the base class always handing this callback an
            ' InvokeCompletedEventArgs; any other object would throw InvalidCastException here.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are forwarded unchanged. A failed request
            ' reaches the handler through Error rather than as a thrown exception, so handlers
            ' must check Error and Cancelled first.
            RaiseEvent progressWorkflowActionCompleted(Me, New progressWorkflowActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' RPC-style mapping: the empty first argument sends an empty SOAPAction. The request is
    ''' written in RequestNamespace while the response is read in a different ResponseNamespace, and
    ''' both must match the server's messages or the call cannot be serialized or read back.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssueById(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssueByIdReturn")> RemoteIssue
        ' Invoke serializes in0 and in1 in this order, posts the request to the proxy's Url and
        ' blocks until the reply arrives. A SOAP fault from the server is thrown here as a
        ' SoapException.
        Dim results() As Object = Me.Invoke("getIssueById", New Object() {in0, in1})
        ' Element 0 of the returned array holds the return value. A nil element gives Nothing, so
        ' this returns Nothing; an element of another type throws InvalidCastException.
        Return CType(results(0),RemoteIssue)
    End Function
    
    ''' <summary>
    ''' Starts the same request without blocking. The callback runs when the reply arrives, and
    ''' asyncState is exposed as the IAsyncResult's AsyncState. The returned IAsyncResult must later
    ''' go to EndgetIssueById to obtain the issue or the error.
    ''' </summary>
    Public Function BegingetIssueById(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The argument array must keep the same order as in the blocking call, because the server
        ' receives an identical message.
        Return Me.BeginInvoke("getIssueById", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetIssueById(ByVal asyncResult As System.IAsyncResult) As RemoteIssue
        ' EndInvoke waits if the request is still running, then returns the out values or rethrows
        ' the exception the request hit.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Unpacks element 0 exactly like the blocking call, so a nil reply again yields Nothing.
        Return CType(results(0),RemoteIssue)
    End Function
    
    ''' <summary>
    ''' Passes Nothing as the user state, so the Completed handler sees UserState = Nothing and
    ''' cannot tell overlapping calls apart.
    ''' </summary>
    Public Overloads Sub getIssueByIdAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getIssueByIdAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' Returns at once; the outcome arrives only through the getIssueByIdCompleted event, so a
    ''' handler should be attached before calling.
    ''' </summary>
    Public Overloads Sub getIssueByIdAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The completion delegate is built on the first async call and kept in the field, so later
        ' calls reuse one delegate instead of allocating a new one each time.
        If (Me.getIssueByIdOperationCompleted Is Nothing) Then
            Me.getIssueByIdOperationCompleted = AddressOf Me.OngetIssueByIdOperationCompleted
        End If
        ' InvokeAsync captures the caller's synchronization context, so
        ' OngetIssueByIdOperationCompleted and the Completed event run on that context (for
        ' example a UI thread) rather than on a network thread. The same userState is what
        ' CancelAsync takes to cancel this request.
        Me.InvokeAsync("getIssueById", New Object() {in0, in1}, Me.getIssueByIdOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssueByIdOperationCompleted(ByVal arg As Object)
        ' Runs once per getIssueByIdAsync call. If no handler is attached when the reply arrives,
        ' the fetched issue is discarded.
        If (Not (Me.getIssueByIdCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The whole Results array goes into the typed args; for this operation it holds the
            ' single RemoteIssue at index 0.
            RaiseEvent getIssueByIdCompleted(Me, New getIssueByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' This add variant takes four arguments, while the two other add variants take three; in3 is a
    ''' string sent after the worklog.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addWorklogWithNewRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal in3 As String) As <System.Xml.Serialization.SoapElementAttribute("addWorklogWithNewRemainingEstimateReturn")> RemoteWorklog
        ' in2 is a RemoteWorklog object that the serializer writes as an encoded structure; in0,
        ' in1 and in3 go as strings, in the order in0, in1, in2, in3.
        Dim results() As Object = Me.Invoke("addWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2, in3})
        ' The result is a new RemoteWorklog read from the response, not the in2 instance passed
        ' in, so values filled in by the server appear only on the returned object.
        Return CType(results(0),RemoteWorklog)
    End Function
    
    Public Function BeginaddWorklogWithNewRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal in3 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Sends the same four-element array as the blocking call; the callback and asyncState are
        ' not part of the message.
        Return Me.BeginInvoke("addWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    Public Function EndaddWorklogWithNewRemainingEstimate(ByVal asyncResult As System.IAsyncResult) As RemoteWorklog
        ' A server fault raised during the Begin phase is thrown here, not from
        ' BeginaddWorklogWithNewRemainingEstimate.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteWorklog)
    End Function
    
    Public Overloads Sub addWorklogWithNewRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal in3 As String)
        ' Delegates to the five-argument overload with a Nothing user state.
        Me.addWorklogWithNewRemainingEstimateAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    Public Overloads Sub addWorklogWithNewRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal in3 As String, ByVal userState As Object)
        ' One cached delegate serves every concurrent call of this operation; calls are told apart
        ' only by their userState.
        If (Me.addWorklogWithNewRemainingEstimateOperationCompleted Is Nothing) Then
            Me.addWorklogWithNewRemainingEstimateOperationCompleted = AddressOf Me.OnaddWorklogWithNewRemainingEstimateOperationCompleted
        End If
        ' The four arguments keep the order used by the blocking call; completion is routed to
        ' OnaddWorklogWithNewRemainingEstimateOperationCompleted.
        Me.InvokeAsync("addWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2, in3}, Me.addWorklogWithNewRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddWorklogWithNewRemainingEstimateOperationCompleted(ByVal arg As Object)
        ' With no handler attached, the worklog the server returned is dropped silently.
        If (Not (Me.addWorklogWithNewRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results carries the returned RemoteWorklog at index 0 for the typed args to expose.
            RaiseEvent addWorklogWithNewRemainingEstimateCompleted(Me, New addWorklogWithNewRemainingEstimateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same shape as the four-argument add, minus the trailing string: only in0, in1 and the
    ''' worklog are sent.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addWorklogAndAutoAdjustRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog) As <System.Xml.Serialization.SoapElementAttribute("addWorklogAndAutoAdjustRemainingEstimateReturn")> RemoteWorklog
        ' The three-element array maps positionally onto the server's in0, in1 and in2 parameters.
        Dim results() As Object = Me.Invoke("addWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1, in2})
        ' Index 0 is the server's RemoteWorklog, a separate instance from in2.
        Return CType(results(0),RemoteWorklog)
    End Function
    
    Public Function BeginaddWorklogAndAutoAdjustRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking start; the returned IAsyncResult must be passed to
        ' EndaddWorklogAndAutoAdjustRemainingEstimate.
        Return Me.BeginInvoke("addWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Function EndaddWorklogAndAutoAdjustRemainingEstimate(ByVal asyncResult As System.IAsyncResult) As RemoteWorklog
        ' Blocks until the request completes if called early, and rethrows any failure from the
        ' request.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteWorklog)
    End Function
    
    Public Overloads Sub addWorklogAndAutoAdjustRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog)
        Me.addWorklogAndAutoAdjustRemainingEstimateAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub addWorklogAndAutoAdjustRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal userState As Object)
        ' Lazily creates the single completion delegate for this operation, as the other Async
        ' methods in this file do.
        If (Me.addWorklogAndAutoAdjustRemainingEstimateOperationCompleted Is Nothing) Then
            Me.addWorklogAndAutoAdjustRemainingEstimateOperationCompleted = AddressOf Me.OnaddWorklogAndAutoAdjustRemainingEstimateOperationCompleted
        End If
        ' Completion is posted back to the synchronization context captured at this call.
        Me.InvokeAsync("addWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1, in2}, Me.addWorklogAndAutoAdjustRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddWorklogAndAutoAdjustRemainingEstimateOperationCompleted(ByVal arg As Object)
        ' Skips building args when nobody listens, which also drops the result.
        If (Not (Me.addWorklogAndAutoAdjustRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent addWorklogAndAutoAdjustRemainingEstimateCompleted(Me, New addWorklogAndAutoAdjustRemainingEstimateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same three arguments as the auto-adjust add; only the operation name sent to the server
    ''' differs, so the two must not be swapped.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addWorklogAndRetainRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog) As <System.Xml.Serialization.SoapElementAttribute("addWorklogAndRetainRemainingEstimateReturn")> RemoteWorklog
        ' The operation name string is what selects the server-side behaviour; the argument array
        ' is identical to the auto-adjust variant.
        Dim results() As Object = Me.Invoke("addWorklogAndRetainRemainingEstimate", New Object() {in0, in1, in2})
        ' Returns the server's copy of the worklog from index 0.
        Return CType(results(0),RemoteWorklog)
    End Function
    
    Public Function BeginaddWorklogAndRetainRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same argument array as the blocking call, with callback and asyncState kept client-side.
        Return Me.BeginInvoke("addWorklogAndRetainRemainingEstimate", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Function EndaddWorklogAndRetainRemainingEstimate(ByVal asyncResult As System.IAsyncResult) As RemoteWorklog
        ' EndInvoke must receive the IAsyncResult returned by
        ' BeginaddWorklogAndRetainRemainingEstimate.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteWorklog)
    End Function
    
    Public Overloads Sub addWorklogAndRetainRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog)
        Me.addWorklogAndRetainRemainingEstimateAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub addWorklogAndRetainRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteWorklog, ByVal userState As Object)
        ' Delegate created on first use and reused afterwards.
        If (Me.addWorklogAndRetainRemainingEstimateOperationCompleted Is Nothing) Then
            Me.addWorklogAndRetainRemainingEstimateOperationCompleted = AddressOf Me.OnaddWorklogAndRetainRemainingEstimateOperationCompleted
        End If
        ' Outcome is delivered through addWorklogAndRetainRemainingEstimateCompleted on the
        ' captured context.
        Me.InvokeAsync("addWorklogAndRetainRemainingEstimate", New Object() {in0, in1, in2}, Me.addWorklogAndRetainRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddWorklogAndRetainRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.addWorklogAndRetainRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The typed args receive the full Results array, whose index 0 is the returned
            ' worklog.
            RaiseEvent addWorklogAndRetainRemainingEstimateCompleted(Me, New addWorklogAndRetainRemainingEstimateCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Delete operations return no value, so success is shown only by Invoke returning without an
    ''' exception.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteWorklogWithNewRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        ' Invoke's result array is ignored here; all three arguments are strings, sent as in0,
        ' in1, in2.
        Me.Invoke("deleteWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BegindeleteWorklogWithNewRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The IAsyncResult still has to be ended even though there is no result to read.
        Return Me.BeginInvoke("deleteWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EnddeleteWorklogWithNewRemainingEstimate(ByVal asyncResult As System.IAsyncResult)
        ' EndInvoke is where a server fault or network error is rethrown; skipping this call loses
        ' any failure.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub deleteWorklogWithNewRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        Me.deleteWorklogWithNewRemainingEstimateAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub deleteWorklogWithNewRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal userState As Object)
        ' Delegate cached on the first call, as in the other Async methods.
        If (Me.deleteWorklogWithNewRemainingEstimateOperationCompleted Is Nothing) Then
            Me.deleteWorklogWithNewRemainingEstimateOperationCompleted = AddressOf Me.OndeleteWorklogWithNewRemainingEstimateOperationCompleted
        End If
        ' Three string arguments in the same order as the blocking delete.
        Me.InvokeAsync("deleteWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2}, Me.deleteWorklogWithNewRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteWorklogWithNewRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteWorklogWithNewRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' With no return value, plain AsyncCompletedEventArgs is used and Results is not
            ' forwarded; only Error tells the handler whether the delete failed.
            RaiseEvent deleteWorklogWithNewRemainingEstimateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes two arguments, one fewer than the delete that sends a trailing string.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteWorklogAndAutoAdjustRemainingEstimate(ByVal in0 As String, ByVal in1 As String)
        ' The two-element array is the whole message; no value comes back.
        Me.Invoke("deleteWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1})
    End Sub
    
    Public Function BegindeleteWorklogAndAutoAdjustRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("deleteWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Sub EnddeleteWorklogAndAutoAdjustRemainingEstimate(ByVal asyncResult As System.IAsyncResult)
        ' Rethrows any failure of the asynchronous delete; there is nothing else to return.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub deleteWorklogAndAutoAdjustRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String)
        Me.deleteWorklogAndAutoAdjustRemainingEstimateAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub deleteWorklogAndAutoAdjustRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Lazily sets up the completion delegate shared by all calls of this operation.
        If (Me.deleteWorklogAndAutoAdjustRemainingEstimateOperationCompleted Is Nothing) Then
            Me.deleteWorklogAndAutoAdjustRemainingEstimateOperationCompleted = AddressOf Me.OndeleteWorklogAndAutoAdjustRemainingEstimateOperationCompleted
        End If
        Me.InvokeAsync("deleteWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1}, Me.deleteWorklogAndAutoAdjustRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteWorklogAndAutoAdjustRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteWorklogAndAutoAdjustRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Error, Cancelled and UserState are the only outcome data for this void operation.
            RaiseEvent deleteWorklogAndAutoAdjustRemainingEstimateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same arguments as the auto-adjust delete; only the operation name differs.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteWorklogAndRetainRemainingEstimate(ByVal in0 As String, ByVal in1 As String)
        ' Sends in0 and in1 under the name deleteWorklogAndRetainRemainingEstimate; that name
        ' alone separates it from the auto-adjust delete.
        Me.Invoke("deleteWorklogAndRetainRemainingEstimate", New Object() {in0, in1})
    End Sub
    
    Public Function BegindeleteWorklogAndRetainRemainingEstimate(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("deleteWorklogAndRetainRemainingEstimate", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Sub EnddeleteWorklogAndRetainRemainingEstimate(ByVal asyncResult As System.IAsyncResult)
        ' Must be called to observe failures of the asynchronous delete.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub deleteWorklogAndRetainRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String)
        Me.deleteWorklogAndRetainRemainingEstimateAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub deleteWorklogAndRetainRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The completion delegate is created once per proxy instance.
        If (Me.deleteWorklogAndRetainRemainingEstimateOperationCompleted Is Nothing) Then
            Me.deleteWorklogAndRetainRemainingEstimateOperationCompleted = AddressOf Me.OndeleteWorklogAndRetainRemainingEstimateOperationCompleted
        End If
        Me.InvokeAsync("deleteWorklogAndRetainRemainingEstimate", New Object() {in0, in1}, Me.deleteWorklogAndRetainRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteWorklogAndRetainRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteWorklogAndRetainRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The handler learns of success only from Error being Nothing and Cancelled being
            ' False.
            RaiseEvent deleteWorklogAndRetainRemainingEstimateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Update places the worklog at in1 and the trailing string at in2, unlike add, where the
    ''' worklog is in2; keeping this order is required because parameters bind by position.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub updateWorklogWithNewRemainingEstimate(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal in2 As String)
        ' No value is returned, so changes the server makes to the worklog are not sent back to
        ' in1.
        Me.Invoke("updateWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BeginupdateWorklogWithNewRemainingEstimate(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal in2 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same three-element array as the blocking update.
        Return Me.BeginInvoke("updateWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EndupdateWorklogWithNewRemainingEstimate(ByVal asyncResult As System.IAsyncResult)
        ' Rethrows any fault from the asynchronous update.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub updateWorklogWithNewRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal in2 As String)
        Me.updateWorklogWithNewRemainingEstimateAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub updateWorklogWithNewRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal in2 As String, ByVal userState As Object)
        ' First async call creates and stores the completion delegate.
        If (Me.updateWorklogWithNewRemainingEstimateOperationCompleted Is Nothing) Then
            Me.updateWorklogWithNewRemainingEstimateOperationCompleted = AddressOf Me.OnupdateWorklogWithNewRemainingEstimateOperationCompleted
        End If
        ' Arguments keep the in0, worklog, string order of the blocking call.
        Me.InvokeAsync("updateWorklogWithNewRemainingEstimate", New Object() {in0, in1, in2}, Me.updateWorklogWithNewRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OnupdateWorklogWithNewRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.updateWorklogWithNewRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Uses plain AsyncCompletedEventArgs because the update returns nothing.
            RaiseEvent updateWorklogWithNewRemainingEstimateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Two arguments: in0 and the worklog, with no trailing string.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub updateWorklogAndAutoAdjustRemainingEstimate(ByVal in0 As String, ByVal in1 As RemoteWorklog)
        ' The server receives the worklog at in1; nothing comes back.
        Me.Invoke("updateWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1})
    End Sub
    
    Public Function BeginupdateWorklogAndAutoAdjustRemainingEstimate(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("updateWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Sub EndupdateWorklogAndAutoAdjustRemainingEstimate(ByVal asyncResult As System.IAsyncResult)
        ' Completes the asynchronous update and rethrows its failure, if any.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub updateWorklogAndAutoAdjustRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As RemoteWorklog)
        Me.updateWorklogAndAutoAdjustRemainingEstimateAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub updateWorklogAndAutoAdjustRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal userState As Object)
        ' Delegate field is filled on first use and reused afterwards.
        If (Me.updateWorklogAndAutoAdjustRemainingEstimateOperationCompleted Is Nothing) Then
            Me.updateWorklogAndAutoAdjustRemainingEstimateOperationCompleted = AddressOf Me.OnupdateWorklogAndAutoAdjustRemainingEstimateOperationCompleted
        End If
        Me.InvokeAsync("updateWorklogAndAutoAdjustRemainingEstimate", New Object() {in0, in1}, Me.updateWorklogAndAutoAdjustRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OnupdateWorklogAndAutoAdjustRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.updateWorklogAndAutoAdjustRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Only error, cancellation and user state reach the handler.
            RaiseEvent updateWorklogAndAutoAdjustRemainingEstimateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same arguments as the auto-adjust update; only the operation name differs.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub updateWorklogAndRetainRemainingEstimate(ByVal in0 As String, ByVal in1 As RemoteWorklog)
        ' The operation name passed here is what distinguishes this from the auto-adjust update.
        Me.Invoke("updateWorklogAndRetainRemainingEstimate", New Object() {in0, in1})
    End Sub
    
    Public Function BeginupdateWorklogAndRetainRemainingEstimate(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("updateWorklogAndRetainRemainingEstimate", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Sub EndupdateWorklogAndRetainRemainingEstimate(ByVal asyncResult As System.IAsyncResult)
        ' End must be called with the IAsyncResult from the matching Begin method.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub updateWorklogAndRetainRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As RemoteWorklog)
        Me.updateWorklogAndRetainRemainingEstimateAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub updateWorklogAndRetainRemainingEstimateAsync(ByVal in0 As String, ByVal in1 As RemoteWorklog, ByVal userState As Object)
        ' Shares one delegate across all calls of this operation.
        If (Me.updateWorklogAndRetainRemainingEstimateOperationCompleted Is Nothing) Then
            Me.updateWorklogAndRetainRemainingEstimateOperationCompleted = AddressOf Me.OnupdateWorklogAndRetainRemainingEstimateOperationCompleted
        End If
        ' Completion is delivered on the synchronization context captured here.
        Me.InvokeAsync("updateWorklogAndRetainRemainingEstimate", New Object() {in0, in1}, Me.updateWorklogAndRetainRemainingEstimateOperationCompleted, userState)
    End Sub
    
    Private Sub OnupdateWorklogAndRetainRemainingEstimateOperationCompleted(ByVal arg As Object)
        If (Not (Me.updateWorklogAndRetainRemainingEstimateCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The handler receives no result, only the outcome flags.
            RaiseEvent updateWorklogAndRetainRemainingEstimateCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Blocking call only; the return element is named getWorklogsReturn and holds an array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getWorklogs(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getWorklogsReturn")> RemoteWorklog()
        ' in0 and in1 are sent as strings; element 0 of the result is itself a RemoteWorklog
        ' array.
        Dim results() As Object = Me.Invoke("getWorklogs", New Object() {in0, in1})
        ' A reply with no worklogs gives a zero-length array, while a nil reply gives Nothing, so
        ' callers need to handle both before iterating.
        Return CType(results(0),RemoteWorklog())
    End Function
    
End Class
