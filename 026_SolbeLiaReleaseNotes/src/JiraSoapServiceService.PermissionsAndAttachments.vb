' Wraps remote SOAP operations on permission schemes, issues, attachments, comments and workflow
' actions as methods of a client proxy that inherits its transport from SoapHttpClientProtocol.
' Each operation comes in up to three shapes. The first is a blocking call built on Invoke. The
' second is a Begin/End pair built on BeginInvoke and EndInvoke. The third is an event-based Async
' call built on InvokeAsync, whose private completion handler raises a Completed event. In every
' shape the operation name and an object array of arguments go to the base class, which serializes
' them RPC-style and hands back the reply as an object array whose first element is the return
' value. The event path keeps one cached callback field per operation that is shared by all its
' calls.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '<remarks/>
    Public Overloads Sub createPermissionSchemeAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal userState As Object)
        ' The completion delegate is created on first use and kept in its field, so every later
        ' call passes InvokeAsync the same SendOrPostCallback instead of allocating a new one.
        If (Me.createPermissionSchemeOperationCompleted Is Nothing) Then
            Me.createPermissionSchemeOperationCompleted = AddressOf Me.OncreatePermissionSchemeOperationCompleted
        End If
        ' InvokeAsync returns at once. The base class posts the completion through the
        ' synchronization context captured here, so a call started on a UI thread has its handler
        ' run on that thread. userState is the key CancelAsync uses to cancel this call, and a
        ' non-Nothing value already held by a call still in flight is rejected by the base class.
        Me.InvokeAsync("createPermissionScheme", New Object() {in0, in1, in2}, Me.createPermissionSchemeOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Runs when the request started by createPermissionSchemeAsync finishes, fails or is
    ''' cancelled. A cancelled call still arrives here, with Cancelled set.
    ''' </summary>
    Private Sub OncreatePermissionSchemeOperationCompleted(ByVal arg As Object)
        ' The event's backing field is Nothing when no handler is attached. In that case no
        ' arguments are built and the result, including any error, is dropped.
        If (Not (Me.createPermissionSchemeCompletedEvent) Is Nothing) Then
            ' The base class always passes an InvokeCompletedEventArgs here. A SOAP fault or
            ' transport error arrives in its Error property instead of being thrown on this
            ' thread.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The typed arguments receive the whole Results array together with the error, cancel
            ' flag and caller state, so subscribers get everything the base class reported.
            RaiseEvent createPermissionSchemeCompleted(Me, New createPermissionSchemeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addPermissionTo(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity) As <System.Xml.Serialization.SoapElementAttribute("addPermissionToReturn")> RemotePermissionScheme
        ' The string passed to Invoke must match this method's own name, because the base class
        ' uses it to find the method's SOAP metadata, including the attribute above that sets the
        ' request and response namespaces. Array elements must follow the parameter order, since
        ' RPC encoding writes them by position. A fault returned by the server is thrown from here
        ' as a SoapException.
        Dim results() As Object = Me.Invoke("addPermissionTo", New Object() {in0, in1, in2, in3})
        ' For a reply carrying one scheme, results has length 1 and results(0) is that scheme,
        ' deserialized from the element named addPermissionToReturn.
        Return CType(results(0),RemotePermissionScheme)
    End Function
    
    '<remarks/>
    Public Function BeginaddPermissionTo(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Sends the same request without blocking. callback runs when the reply arrives, possibly
        ' on a pool thread, and the IAsyncResult returned here must be passed to
        ' EndaddPermissionTo to collect the outcome.
        Return Me.BeginInvoke("addPermissionTo", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndaddPermissionTo(ByVal asyncResult As System.IAsyncResult) As RemotePermissionScheme
        ' EndInvoke waits if the request is still running and rethrows any failure. On the
        ' Begin/End path, errors surface here and not in BeginaddPermissionTo.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemotePermissionScheme)
    End Function
    
    '<remarks/>
    Public Overloads Sub addPermissionToAsync(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity)
        ' Passing Nothing as userState lets several calls run at once, but none of them can then
        ' be cancelled individually through CancelAsync.
        Me.addPermissionToAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub addPermissionToAsync(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity, ByVal userState As Object)
        If (Me.addPermissionToOperationCompleted Is Nothing) Then
            Me.addPermissionToOperationCompleted = AddressOf Me.OnaddPermissionToOperationCompleted
        End If
        ' The four arguments are packed in the same order as the blocking call. The reply reaches
        ' OnaddPermissionToOperationCompleted through the cached delegate.
        Me.InvokeAsync("addPermissionTo", New Object() {in0, in1, in2, in3}, Me.addPermissionToOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddPermissionToOperationCompleted(ByVal arg As Object)
        ' With no subscriber, the scheme returned by the server is discarded.
        If (Not (Me.addPermissionToCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent addPermissionToCompleted(Me, New addPermissionToCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function deletePermissionFrom(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity) As <System.Xml.Serialization.SoapElementAttribute("deletePermissionFromReturn")> RemotePermissionScheme
        ' Same argument layout and reply shape as addPermissionTo: a session string, the scheme,
        ' the permission and the entity in that order, with a scheme read back from element 0.
        Dim results() As Object = Me.Invoke("deletePermissionFrom", New Object() {in0, in1, in2, in3})
        Return CType(results(0),RemotePermissionScheme)
    End Function
    
    '<remarks/>
    Public Function BegindeletePermissionFrom(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The state object given here comes back unchanged as AsyncState on the IAsyncResult, so
        ' the callback can tell concurrent calls apart.
        Return Me.BeginInvoke("deletePermissionFrom", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EnddeletePermissionFrom(ByVal asyncResult As System.IAsyncResult) As RemotePermissionScheme
        ' Calling this on an IAsyncResult that came from a different Begin method breaks the cast
        ' below, because element 0 would not hold a permission scheme.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemotePermissionScheme)
    End Function
    
    '<remarks/>
    Public Overloads Sub deletePermissionFromAsync(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity)
        Me.deletePermissionFromAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub deletePermissionFromAsync(ByVal in0 As String, ByVal in1 As RemotePermissionScheme, ByVal in2 As RemotePermission, ByVal in3 As RemoteEntity, ByVal userState As Object)
        ' This field is separate from the one used by addPermissionToAsync, so the two operations
        ' never share a completion handler.
        If (Me.deletePermissionFromOperationCompleted Is Nothing) Then
            Me.deletePermissionFromOperationCompleted = AddressOf Me.OndeletePermissionFromOperationCompleted
        End If
        ' userState travels with the request and reappears on the completed event, so it is the
        ' only link between this call and its result.
        Me.InvokeAsync("deletePermissionFrom", New Object() {in0, in1, in2, in3}, Me.deletePermissionFromOperationCompleted, userState)
    End Sub
    
    Private Sub OndeletePermissionFromOperationCompleted(ByVal arg As Object)
        ' As with the other handlers, the allocation and the event are skipped when nobody
        ' listens.
        If (Not (Me.deletePermissionFromCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent deletePermissionFromCompleted(Me, New deletePermissionFromCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deletePermissionScheme(ByVal in0 As String, ByVal in1 As String)
        ' This operation returns nothing. The array from Invoke is ignored, and success is known
        ' only because the call returns without throwing.
        Me.Invoke("deletePermissionScheme", New Object() {in0, in1})
    End Sub
    
    '<remarks/>
    Public Function BegindeletePermissionScheme(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Only the two string arguments are sent. There is no reply value for the matching End
        ' call to unpack.
        Return Me.BeginInvoke("deletePermissionScheme", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Sub EnddeletePermissionScheme(ByVal asyncResult As System.IAsyncResult)
        ' EndInvoke is still needed even without a result, because it is where a failed delete is
        ' rethrown and where the request's resources are released.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '<remarks/>
    Public Overloads Sub deletePermissionSchemeAsync(ByVal in0 As String, ByVal in1 As String)
        Me.deletePermissionSchemeAsync(in0, in1, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub deletePermissionSchemeAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The delegate is cached in a field of its own, independent of the other permission-scheme
        ' operations.
        If (Me.deletePermissionSchemeOperationCompleted Is Nothing) Then
            Me.deletePermissionSchemeOperationCompleted = AddressOf Me.OndeletePermissionSchemeOperationCompleted
        End If
        Me.InvokeAsync("deletePermissionScheme", New Object() {in0, in1}, Me.deletePermissionSchemeOperationCompleted, userState)
    End Sub
    
    Private Sub OndeletePermissionSchemeOperationCompleted(ByVal arg As Object)
        ' With no subscriber, the only sign of a failed delete, the Error property, is lost.
        If (Not (Me.deletePermissionSchemeCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' With no return value there is no Results array to wrap. The plain
            ' AsyncCompletedEventArgs from System.ComponentModel is used, and subscribers must
            ' check Error and Cancelled to learn whether the delete took place.
            RaiseEvent deletePermissionSchemeCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createIssueWithSecurityLevel(ByVal in0 As String, ByVal in1 As RemoteIssue, ByVal in2 As Long) As <System.Xml.Serialization.SoapElementAttribute("createIssueWithSecurityLevelReturn")> RemoteIssue
        ' in2 is a 64-bit integer sent after the issue object in the RPC body. Swapping the order
        ' in this array would put the wrong value under each parameter.
        Dim results() As Object = Me.Invoke("createIssueWithSecurityLevel", New Object() {in0, in1, in2})
        ' The issue in element 0 is a new object built from the reply. It is separate from the in1
        ' object that was sent.
        Return CType(results(0),RemoteIssue)
    End Function
    
    '<remarks/>
    Public Function BegincreateIssueWithSecurityLevel(ByVal in0 As String, ByVal in1 As RemoteIssue, ByVal in2 As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Begin/End counterpart of createIssueWithSecurityLevel with the same three arguments, so
        ' the caller's thread is not held while the issue is created.
        Return Me.BeginInvoke("createIssueWithSecurityLevel", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndcreateIssueWithSecurityLevel(ByVal asyncResult As System.IAsyncResult) As RemoteIssue
        ' Any fault from the server is rethrown here, not in the Begin call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue)
    End Function
    
    '<remarks/>
    Public Overloads Sub createIssueWithSecurityLevelAsync(ByVal in0 As String, ByVal in1 As RemoteIssue, ByVal in2 As Long)
        ' Forwards with userState Nothing. This overload suits a single outstanding call that
        ' never needs individual cancellation.
        Me.createIssueWithSecurityLevelAsync(in0, in1, in2, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub createIssueWithSecurityLevelAsync(ByVal in0 As String, ByVal in1 As RemoteIssue, ByVal in2 As Long, ByVal userState As Object)
        If (Me.createIssueWithSecurityLevelOperationCompleted Is Nothing) Then
            Me.createIssueWithSecurityLevelOperationCompleted = AddressOf Me.OncreateIssueWithSecurityLevelOperationCompleted
        End If
        ' The Long argument is boxed into the object array and unboxed by the serializer, so its
        ' value travels unchanged.
        Me.InvokeAsync("createIssueWithSecurityLevel", New Object() {in0, in1, in2}, Me.createIssueWithSecurityLevelOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateIssueWithSecurityLevelOperationCompleted(ByVal arg As Object)
        ' Handler shared by every createIssueWithSecurityLevelAsync call on this instance. Calls
        ' are told apart only by the userState they carried.
        If (Not (Me.createIssueWithSecurityLevelCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The created issue is in Results(0) of the wrapped array, unless Error is set.
            RaiseEvent createIssueWithSecurityLevelCompleted(Me, New createIssueWithSecurityLevelCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addAttachmentsToIssue(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As SByte) As <System.Xml.Serialization.SoapElementAttribute("addAttachmentsToIssueReturn")> Boolean
        ' in2 (a string array) and in3 (a signed byte array) are sent as two separate array
        ' parameters, each encoded as a SOAP array in the position given here. Nothing in this
        ' method ties the entries of one array to the other.
        Dim results() As Object = Me.Invoke("addAttachmentsToIssue", New Object() {in0, in1, in2, in3})
        ' The server's answer is a single Boolean unboxed from element 0, so failure can show up
        ' either as a thrown SoapException or as False.
        Return CType(results(0),Boolean)
    End Function
    
    '<remarks/>
    Public Function BeginaddAttachmentsToIssue(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As SByte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The whole byte array is serialized into the request before it is sent, so a large
        ' attachment is held in memory for the life of the call.
        Return Me.BeginInvoke("addAttachmentsToIssue", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndaddAttachmentsToIssue(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Both failure paths remain open here: an exception from EndInvoke or a False return.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '<remarks/>
    Public Overloads Sub addAttachmentsToIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As SByte)
        Me.addAttachmentsToIssueAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub addAttachmentsToIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As SByte, ByVal userState As Object)
        ' The cached delegate for attachment uploads. Like the others, it is assigned once and
        ' reused.
        If (Me.addAttachmentsToIssueOperationCompleted Is Nothing) Then
            Me.addAttachmentsToIssueOperationCompleted = AddressOf Me.OnaddAttachmentsToIssueOperationCompleted
        End If
        ' Every argument array is captured in the request at this point. Changing the caller's
        ' arrays afterwards does not affect what was already serialized.
        Me.InvokeAsync("addAttachmentsToIssue", New Object() {in0, in1, in2, in3}, Me.addAttachmentsToIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddAttachmentsToIssueOperationCompleted(ByVal arg As Object)
        ' Without a subscriber, the Boolean outcome of the upload is discarded.
        If (Not (Me.addAttachmentsToIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent addAttachmentsToIssueCompleted(Me, New addAttachmentsToIssueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getAttachmentsFromIssue(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getAttachmentsFromIssueReturn")> RemoteAttachment()
        ' Asks for the attachment descriptions of one issue. The two strings are packed in
        ' parameter order.
        Dim results() As Object = Me.Invoke("getAttachmentsFromIssue", New Object() {in0, in1})
        ' The reply is an array of RemoteAttachment. An empty array means the call succeeded and
        ' no attachments were listed.
        Return CType(results(0),RemoteAttachment())
    End Function
    
    '<remarks/>
    Public Function BegingetAttachmentsFromIssue(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking form. The array result is obtained only through EndgetAttachmentsFromIssue.
        Return Me.BeginInvoke("getAttachmentsFromIssue", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndgetAttachmentsFromIssue(ByVal asyncResult As System.IAsyncResult) As RemoteAttachment()
        ' Element 0 holds the entire array; the elements of results are not the attachments one by
        ' one.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteAttachment())
    End Function
    
    '<remarks/>
    Public Overloads Sub getAttachmentsFromIssueAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getAttachmentsFromIssueAsync(in0, in1, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub getAttachmentsFromIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The delegate is cached on first use, as in the other Async methods.
        If (Me.getAttachmentsFromIssueOperationCompleted Is Nothing) Then
            Me.getAttachmentsFromIssueOperationCompleted = AddressOf Me.OngetAttachmentsFromIssueOperationCompleted
        End If
        ' The request is queued to run in the background. The array reply comes back through
        ' OngetAttachmentsFromIssueOperationCompleted.
        Me.InvokeAsync("getAttachmentsFromIssue", New Object() {in0, in1}, Me.getAttachmentsFromIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OngetAttachmentsFromIssueOperationCompleted(ByVal arg As Object)
        If (Not (Me.getAttachmentsFromIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The attachment array is passed on inside Results for the typed event arguments.
            RaiseEvent getAttachmentsFromIssueCompleted(Me, New getAttachmentsFromIssueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteIssue(ByVal in0 As String, ByVal in1 As String)
        ' Like deletePermissionScheme, there is no reply value. A normal return means the server
        ' reported no fault.
        Me.Invoke("deleteIssue", New Object() {in0, in1})
    End Sub
    
    '<remarks/>
    Public Function BegindeleteIssue(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The IAsyncResult returned here is the only handle for finishing this delete through
        ' EnddeleteIssue.
        Return Me.BeginInvoke("deleteIssue", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Sub EnddeleteIssue(ByVal asyncResult As System.IAsyncResult)
        ' This must be called to see whether the delete failed, since there is no return value to
        ' check.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '<remarks/>
    Public Overloads Sub deleteIssueAsync(ByVal in0 As String, ByVal in1 As String)
        Me.deleteIssueAsync(in0, in1, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub deleteIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Separate cached delegate for issue deletion.
        If (Me.deleteIssueOperationCompleted Is Nothing) Then
            Me.deleteIssueOperationCompleted = AddressOf Me.OndeleteIssueOperationCompleted
        End If
        ' Two string arguments, no reply value. The completed event carries only the error, the
        ' cancel flag and the state.
        Me.InvokeAsync("deleteIssue", New Object() {in0, in1}, Me.deleteIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteIssueOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' For the same reason as deletePermissionScheme, the plain AsyncCompletedEventArgs is
            ' used because there are no results.
            RaiseEvent deleteIssueCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function hasPermissionToEditComment(ByVal in0 As String, ByVal in1 As RemoteComment) As <System.Xml.Serialization.SoapElementAttribute("hasPermissionToEditCommentReturn")> Boolean
        ' Sends the comment object, not just an identifier, so the serializer encodes the whole
        ' RemoteComment in the request.
        Dim results() As Object = Me.Invoke("hasPermissionToEditComment", New Object() {in0, in1})
        ' The Boolean answer comes from element 0. A fault is thrown instead of being turned into
        ' False.
        Return CType(results(0),Boolean)
    End Function
    
    '<remarks/>
    Public Function BeginhasPermissionToEditComment(ByVal in0 As String, ByVal in1 As RemoteComment, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking form of the permission check, with the same two arguments in the same
        ' order.
        Return Me.BeginInvoke("hasPermissionToEditComment", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndhasPermissionToEditComment(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '<remarks/>
    Public Overloads Sub hasPermissionToEditCommentAsync(ByVal in0 As String, ByVal in1 As RemoteComment)
        Me.hasPermissionToEditCommentAsync(in0, in1, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub hasPermissionToEditCommentAsync(ByVal in0 As String, ByVal in1 As RemoteComment, ByVal userState As Object)
        ' The delegate is cached once per instance for this check.
        If (Me.hasPermissionToEditCommentOperationCompleted Is Nothing) Then
            Me.hasPermissionToEditCommentOperationCompleted = AddressOf Me.OnhasPermissionToEditCommentOperationCompleted
        End If
        ' Each call gets its own request. Results from calls started in a row may complete in any
        ' order, which is why userState is the way to match them.
        Me.InvokeAsync("hasPermissionToEditComment", New Object() {in0, in1}, Me.hasPermissionToEditCommentOperationCompleted, userState)
    End Sub
    
    Private Sub OnhasPermissionToEditCommentOperationCompleted(ByVal arg As Object)
        If (Not (Me.hasPermissionToEditCommentCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The Boolean answer is inside Results, wrapped for the typed event.
            RaiseEvent hasPermissionToEditCommentCompleted(Me, New hasPermissionToEditCommentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function editComment(ByVal in0 As String, ByVal in1 As RemoteComment) As <System.Xml.Serialization.SoapElementAttribute("editCommentReturn")> RemoteComment
        ' Same argument shape as hasPermissionToEditComment, but the reply is a comment object
        ' rather than a Boolean.
        Dim results() As Object = Me.Invoke("editComment", New Object() {in0, in1})
        ' The returned comment is built from the response. It is not the in1 object passed in.
        Return CType(results(0),RemoteComment)
    End Function
    
    '<remarks/>
    Public Function BegineditComment(ByVal in0 As String, ByVal in1 As RemoteComment, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Begin form of editComment. The edited comment is available only from EndeditComment.
        Return Me.BeginInvoke("editComment", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndeditComment(ByVal asyncResult As System.IAsyncResult) As RemoteComment
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteComment)
    End Function
    
    '<remarks/>
    Public Overloads Sub editCommentAsync(ByVal in0 As String, ByVal in1 As RemoteComment)
        Me.editCommentAsync(in0, in1, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub editCommentAsync(ByVal in0 As String, ByVal in1 As RemoteComment, ByVal userState As Object)
        ' The delegate is cached on first use. Like every Async method here, this depends on the
        ' handler keeping the signature that SendOrPostCallback expects.
        If (Me.editCommentOperationCompleted Is Nothing) Then
            Me.editCommentOperationCompleted = AddressOf Me.OneditCommentOperationCompleted
        End If
        ' The comment object is serialized when the request is sent, so later changes to it by the
        ' caller are not included.
        Me.InvokeAsync("editComment", New Object() {in0, in1}, Me.editCommentOperationCompleted, userState)
    End Sub
    
    Private Sub OneditCommentOperationCompleted(ByVal arg As Object)
        If (Not (Me.editCommentCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The edited comment is carried in Results for the typed event arguments.
            RaiseEvent editCommentCompleted(Me, New editCommentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getFieldsForAction(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String) As <System.Xml.Serialization.SoapElementAttribute("getFieldsForActionReturn")> RemoteField()
        ' Three strings are packed in parameter order. The reply is an array of field
        ' descriptions.
        Dim results() As Object = Me.Invoke("getFieldsForAction", New Object() {in0, in1, in2})
        ' Element 0 is the whole field array, cast back to RemoteField().
        Return CType(results(0),RemoteField())
    End Function
    
    '<remarks/>
    Public Function BegingetFieldsForAction(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking form with the same three string arguments.
        Return Me.BeginInvoke("getFieldsForAction", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndgetFieldsForAction(ByVal asyncResult As System.IAsyncResult) As RemoteField()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteField())
    End Function
    
    '<remarks/>
    Public Overloads Sub getFieldsForActionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        Me.getFieldsForActionAsync(in0, in1, in2, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub getFieldsForActionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal userState As Object)
        ' Separate cached delegate for the field query.
        If (Me.getFieldsForActionOperationCompleted Is Nothing) Then
            Me.getFieldsForActionOperationCompleted = AddressOf Me.OngetFieldsForActionOperationCompleted
        End If
        ' The three strings go out in the same order as the blocking call.
        Me.InvokeAsync("getFieldsForAction", New Object() {in0, in1, in2}, Me.getFieldsForActionOperationCompleted, userState)
    End Sub
    
    Private Sub OngetFieldsForActionOperationCompleted(ByVal arg As Object)
        If (Not (Me.getFieldsForActionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The field array is handed on inside Results.
            RaiseEvent getFieldsForActionCompleted(Me, New getFieldsForActionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function progressWorkflowAction(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3() As RemoteFieldValue) As <System.Xml.Serialization.SoapElementAttribute("progressWorkflowActionReturn")> RemoteIssue
        ' The fourth argument is an array of field values encoded as a SOAP array after the three
        ' strings. The reply is the resulting issue.
        Dim results() As Object = Me.Invoke("progressWorkflowAction", New Object() {in0, in1, in2, in3})
        ' The issue returned in element 0 is deserialized from progressWorkflowActionReturn.
        Return CType(results(0),RemoteIssue)
    End Function
    
    '<remarks/>
    Public Function BeginprogressWorkflowAction(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3() As RemoteFieldValue, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Begin form. The resulting issue is available only from EndprogressWorkflowAction.
        Return Me.BeginInvoke("progressWorkflowAction", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '<remarks/>
    Public Function EndprogressWorkflowAction(ByVal asyncResult As System.IAsyncResult) As RemoteIssue
        ' Failures of the workflow step are rethrown here.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue)
    End Function
    
    '<remarks/>
    Public Overloads Sub progressWorkflowActionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3() As RemoteFieldValue)
        ' Forwards with userState Nothing, so the call cannot be cancelled on its own.
        Me.progressWorkflowActionAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '<remarks/>
    Public Overloads Sub progressWorkflowActionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3() As RemoteFieldValue, ByVal userState As Object)
        ' The delegate for this operation is cached the same way as for the others.
        If (Me.progressWorkflowActionOperationCompleted Is Nothing) Then
            Me.progressWorkflowActionOperationCompleted = AddressOf Me.OnprogressWorkflowActionOperationCompleted
        End If
        ' The completion is routed to OnprogressWorkflowActionOperationCompleted through the
        ' cached delegate, with userState carried through unchanged.
        Me.InvokeAsync("progressWorkflowAction", New Object() {in0, in1, in2, in3}, Me.progressWorkflowActionOperationCompleted, userState)
    End Sub
    
End Class
