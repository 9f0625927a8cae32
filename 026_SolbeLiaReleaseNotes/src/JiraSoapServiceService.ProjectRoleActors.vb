' Client-side calls to a remote SOAP RPC service for project roles, their actors and default
' actors, the notification and permission schemes tied to a role, and project deletion, lookup and
' versions. Each operation is offered in up to three styles, and all of them go through the base
' SoapHttpClientProtocol: a blocking call through Invoke, a Begin/End pair over BeginInvoke and
' EndInvoke, and event-based Async overloads through InvokeAsync. The event style keeps one lazily
' created callback delegate per operation. The base class calls that delegate when the reply
' arrives, and it raises the matching Completed event only if a handler is attached. In every
' style, the string given to the base class must be the name of the attributed blocking method in
' this class, and the argument array must list the parameters in declaration order, because the
' base class maps values to SOAP parts by position.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub updateProjectRole(ByVal in0 As String, ByVal in1 As RemoteProjectRole)
        ' Blocks until the reply arrives. A SOAP fault or transport failure surfaces as an
        ' exception from Invoke, and the returned array is discarded because the operation has no
        ' result.
        Me.Invoke("updateProjectRole", New Object() {in0, in1})
    End Sub
    
    '''<remarks/>
    Public Function BeginupdateProjectRole(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the same request without blocking. The callback runs on completion, and
        ' asyncState comes back on the IAsyncResult, which must later be handed to
        ' EndupdateProjectRole.
        Return Me.BeginInvoke("updateProjectRole", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndupdateProjectRole(ByVal asyncResult As System.IAsyncResult)
        ' Waits if the call is still running and rethrows any error it hit. Pass the IAsyncResult
        ' returned by BeginupdateProjectRole.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub updateProjectRoleAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole)
        ' Shorthand that sends Nothing as userState, so the Completed handler gets no token to
        ' tell overlapping calls apart.
        Me.updateProjectRoleAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub updateProjectRoleAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal userState As Object)
        ' The completion delegate is built on first use and cached in a field, so later async
        ' calls reuse one instance instead of allocating a new one each time.
        If (Me.updateProjectRoleOperationCompleted Is Nothing) Then
            ' Binds the private completion handler below; the base class invokes it with an
            ' InvokeCompletedEventArgs boxed as Object.
            Me.updateProjectRoleOperationCompleted = AddressOf Me.OnupdateProjectRoleOperationCompleted
        End If
        ' InvokeAsync returns at once and later posts the completion through the synchronization
        ' context captured at this point, so a call made on a UI thread gets its event on that
        ' thread.
        Me.InvokeAsync("updateProjectRole", New Object() {in0, in1}, Me.updateProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OnupdateProjectRoleOperationCompleted(ByVal arg As Object)
        ' VB exposes the hidden backing delegate of the event as updateProjectRoleCompletedEvent.
        ' It is Nothing when no handler is attached, and then the outcome, errors included, is
        ' dropped.
        If (Not (Me.updateProjectRoleCompletedEvent) Is Nothing) Then
            ' The cast is valid because this method is only reached through the delegate passed to
            ' InvokeAsync.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' There is no result to carry, so plain AsyncCompletedEventArgs holds just the error,
            ' the cancellation flag and the caller's userState. Handlers must check Error before
            ' assuming success.
            RaiseEvent updateProjectRoleCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createProjectRole(ByVal in0 As String, ByVal in1 As RemoteProjectRole) As <System.Xml.Serialization.SoapElementAttribute("createProjectRoleReturn")> RemoteProjectRole
        ' Invoke returns the return value first, followed by any out parameters. This operation
        ' has no out parameters, so the created role is at index 0.
        Dim results() As Object = Me.Invoke("createProjectRole", New Object() {in0, in1})
        ' A Nothing reply passes through as Nothing. An element of an unexpected type raises
        ' InvalidCastException here instead of reaching the caller.
        Return CType(results(0),RemoteProjectRole)
    End Function
    
    '''<remarks/>
    Public Function BegincreateProjectRole(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Uses the same two-element argument array as the blocking call. The created role is read
        ' later by EndcreateProjectRole.
        Return Me.BeginInvoke("createProjectRole", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndcreateProjectRole(ByVal asyncResult As System.IAsyncResult) As RemoteProjectRole
        ' EndInvoke rethrows any fault from the request before the array is unpacked, so a failed
        ' call never reaches the cast below.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Unpacks index 0 in the same way as the blocking version.
        Return CType(results(0),RemoteProjectRole)
    End Function
    
    '''<remarks/>
    Public Overloads Sub createProjectRoleAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole)
        ' Forwards with a Nothing userState to the full overload.
        Me.createProjectRoleAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub createProjectRoleAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal userState As Object)
        ' Each operation keeps its own cached delegate, so replies are routed to the right
        ' Completed event even when several kinds of call are in flight.
        If (Me.createProjectRoleOperationCompleted Is Nothing) Then
            Me.createProjectRoleOperationCompleted = AddressOf Me.OncreateProjectRoleOperationCompleted
        End If
        ' userState travels with the request and returns on the event args, so one handler can
        ' match replies to the calls that caused them.
        Me.InvokeAsync("createProjectRole", New Object() {in0, in1}, Me.createProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateProjectRoleOperationCompleted(ByVal arg As Object)
        ' Skips all work when nobody listens, including building the event args.
        If (Not (Me.createProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Unlike the operations with no result, this passes the raw Results array along so the
            ' returned role can reach the handler.
            RaiseEvent createProjectRoleCompleted(Me, New createProjectRoleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function isProjectRoleNameUnique(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("isProjectRoleNameUniqueReturn")> Boolean
        ' in0 and in1 are both strings, so swapping them still compiles and serializes but puts
        ' each value in the wrong SOAP part. The array order must match the declaration.
        Dim results() As Object = Me.Invoke("isProjectRoleNameUnique", New Object() {in0, in1})
        ' If the reply element were Nothing, VB's CType gives False instead of throwing, so an
        ' empty answer reads as not unique.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginisProjectRoleNameUnique(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking start; the Boolean is recovered only through EndisProjectRoleNameUnique.
        Return Me.BeginInvoke("isProjectRoleNameUnique", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndisProjectRoleNameUnique(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Any server fault is rethrown here, so a False result always comes from a completed reply
        ' and not from an error.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same conversion as the blocking call, including Nothing becoming False.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub isProjectRoleNameUniqueAsync(ByVal in0 As String, ByVal in1 As String)
        ' Convenience overload with no userState.
        Me.isProjectRoleNameUniqueAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub isProjectRoleNameUniqueAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Lazy creation of the completion delegate, shared by every later call of this operation.
        If (Me.isProjectRoleNameUniqueOperationCompleted Is Nothing) Then
            Me.isProjectRoleNameUniqueOperationCompleted = AddressOf Me.OnisProjectRoleNameUniqueOperationCompleted
        End If
        ' Returns immediately; the answer arrives only through isProjectRoleNameUniqueCompleted.
        Me.InvokeAsync("isProjectRoleNameUnique", New Object() {in0, in1}, Me.isProjectRoleNameUniqueOperationCompleted, userState)
    End Sub
    
    Private Sub OnisProjectRoleNameUniqueOperationCompleted(ByVal arg As Object)
        ' Without a subscriber, the Boolean answer and any error are discarded.
        If (Not (Me.isProjectRoleNameUniqueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results is forwarded so the Boolean can reach the handler.
            RaiseEvent isProjectRoleNameUniqueCompleted(Me, New isProjectRoleNameUniqueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub addActorsToProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String)
        ' The five values must follow the parameter order. For example, a call with (x, names,
        ' role, proj, t) builds {x, names, role, proj, t}, and element 2 is serialized as part
        ' in2. in1 is a String array and is sent as one array part.
        Me.Invoke("addActorsToProjectRole", New Object() {in0, in1, in2, in3, in4})
    End Sub
    
    '''<remarks/>
    Public Function BeginaddActorsToProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same five-element array as the blocking call, followed by the standard callback and
        ' state pair.
        Return Me.BeginInvoke("addActorsToProjectRole", New Object() {in0, in1, in2, in3, in4}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndaddActorsToProjectRole(ByVal asyncResult As System.IAsyncResult)
        ' Used only to wait for completion and surface errors, since the operation returns
        ' nothing.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub addActorsToProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String)
        ' Forwards with userState set to Nothing.
        Me.addActorsToProjectRoleAsync(in0, in1, in2, in3, in4, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub addActorsToProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String, ByVal userState As Object)
        ' Builds the delegate on first use; later calls skip this branch.
        If (Me.addActorsToProjectRoleOperationCompleted Is Nothing) Then
            Me.addActorsToProjectRoleOperationCompleted = AddressOf Me.OnaddActorsToProjectRoleOperationCompleted
        End If
        ' Any argument left as Nothing is still placed in its slot, keeping later values in their
        ' positions.
        Me.InvokeAsync("addActorsToProjectRole", New Object() {in0, in1, in2, in3, in4}, Me.addActorsToProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddActorsToProjectRoleOperationCompleted(ByVal arg As Object)
        ' No handler means a failure of the actor update goes unnoticed.
        If (Not (Me.addActorsToProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Completion carries only status, because the server returns no value for this
            ' operation.
            RaiseEvent addActorsToProjectRoleCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub removeActorsFromProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String)
        ' Mirrors addActorsToProjectRole in shape: the same five parameter types in the same
        ' order, sent under a different operation name.
        Me.Invoke("removeActorsFromProjectRole", New Object() {in0, in1, in2, in3, in4})
    End Sub
    
    '''<remarks/>
    Public Function BeginremoveActorsFromProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Begins the removal; EndremoveActorsFromProjectRole must be called to observe a fault.
        Return Me.BeginInvoke("removeActorsFromProjectRole", New Object() {in0, in1, in2, in3, in4}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndremoveActorsFromProjectRole(ByVal asyncResult As System.IAsyncResult)
        ' Rethrows any error raised while the removal ran.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub removeActorsFromProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String)
        ' Shorthand overload passing Nothing as userState.
        Me.removeActorsFromProjectRoleAsync(in0, in1, in2, in3, in4, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub removeActorsFromProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As RemoteProject, ByVal in4 As String, ByVal userState As Object)
        ' Same cache-once delegate pattern as the other operations, kept in this operation's own
        ' field.
        If (Me.removeActorsFromProjectRoleOperationCompleted Is Nothing) Then
            Me.removeActorsFromProjectRoleOperationCompleted = AddressOf Me.OnremoveActorsFromProjectRoleOperationCompleted
        End If
        ' The array matches the blocking call element for element, so both styles send identical
        ' SOAP bodies.
        Me.InvokeAsync("removeActorsFromProjectRole", New Object() {in0, in1, in2, in3, in4}, Me.removeActorsFromProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OnremoveActorsFromProjectRoleOperationCompleted(ByVal arg As Object)
        ' Returns silently when no handler is attached.
        If (Not (Me.removeActorsFromProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Reports only error, cancellation and userState, since there is no payload.
            RaiseEvent removeActorsFromProjectRoleCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub addDefaultActorsToProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String)
        ' Four arguments this time, with no RemoteProject part: the role comes third and the
        ' trailing string fourth.
        Me.Invoke("addDefaultActorsToProjectRole", New Object() {in0, in1, in2, in3})
    End Sub
    
    '''<remarks/>
    Public Function BeginaddDefaultActorsToProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking form with the same four-element array.
        Return Me.BeginInvoke("addDefaultActorsToProjectRole", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndaddDefaultActorsToProjectRole(ByVal asyncResult As System.IAsyncResult)
        ' Completes the call and rethrows any fault; nothing is returned.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub addDefaultActorsToProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String)
        ' Forwards with a Nothing userState.
        Me.addDefaultActorsToProjectRoleAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub addDefaultActorsToProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String, ByVal userState As Object)
        ' Creates this operation's completion delegate once and stores it.
        If (Me.addDefaultActorsToProjectRoleOperationCompleted Is Nothing) Then
            Me.addDefaultActorsToProjectRoleOperationCompleted = AddressOf Me.OnaddDefaultActorsToProjectRoleOperationCompleted
        End If
        ' The event-based path for the same four values; completion arrives on
        ' addDefaultActorsToProjectRoleCompleted.
        Me.InvokeAsync("addDefaultActorsToProjectRole", New Object() {in0, in1, in2, in3}, Me.addDefaultActorsToProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddDefaultActorsToProjectRoleOperationCompleted(ByVal arg As Object)
        ' The outcome is dropped when nothing is subscribed.
        If (Not (Me.addDefaultActorsToProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Status-only event args, matching the operation's lack of a result.
            RaiseEvent addDefaultActorsToProjectRoleCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub removeDefaultActorsFromProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String)
        ' Same parameter layout as addDefaultActorsToProjectRole, sent under the removal operation
        ' name.
        Me.Invoke("removeDefaultActorsFromProjectRole", New Object() {in0, in1, in2, in3})
    End Sub
    
    '''<remarks/>
    Public Function BeginremoveDefaultActorsFromProjectRole(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the removal without blocking the caller.
        Return Me.BeginInvoke("removeDefaultActorsFromProjectRole", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EndremoveDefaultActorsFromProjectRole(ByVal asyncResult As System.IAsyncResult)
        ' Must receive the IAsyncResult from BeginremoveDefaultActorsFromProjectRole; it rethrows
        ' any fault.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub removeDefaultActorsFromProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String)
        ' Convenience overload without userState.
        Me.removeDefaultActorsFromProjectRoleAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub removeDefaultActorsFromProjectRoleAsync(ByVal in0 As String, ByVal in1 As String(), ByVal in2 As RemoteProjectRole, ByVal in3 As String, ByVal userState As Object)
        ' Lazy, one-time creation of the callback delegate.
        If (Me.removeDefaultActorsFromProjectRoleOperationCompleted Is Nothing) Then
            Me.removeDefaultActorsFromProjectRoleOperationCompleted = AddressOf Me.OnremoveDefaultActorsFromProjectRoleOperationCompleted
        End If
        ' Hands the call to the base class, which owns its completion from here on.
        Me.InvokeAsync("removeDefaultActorsFromProjectRole", New Object() {in0, in1, in2, in3}, Me.removeDefaultActorsFromProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OnremoveDefaultActorsFromProjectRoleOperationCompleted(ByVal arg As Object)
        ' Handler presence check on the hidden backing field of the event.
        If (Not (Me.removeDefaultActorsFromProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Only error, cancellation and userState are reported.
            RaiseEvent removeDefaultActorsFromProjectRoleCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getAssociatedNotificationSchemes(ByVal in0 As String, ByVal in1 As RemoteProjectRole) As <System.Xml.Serialization.SoapElementAttribute("getAssociatedNotificationSchemesReturn")> RemoteScheme()
        ' The reply is an array of schemes, returned as the single element at index 0.
        Dim results() As Object = Me.Invoke("getAssociatedNotificationSchemes", New Object() {in0, in1})
        ' The cast applies to the whole array. A Nothing reply stays Nothing, so callers should
        ' not assume they get an empty array.
        Return CType(results(0),RemoteScheme())
    End Function
    
    '''<remarks/>
    Public Function BegingetAssociatedNotificationSchemes(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Begins the query; the array is read through EndgetAssociatedNotificationSchemes.
        Return Me.BeginInvoke("getAssociatedNotificationSchemes", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetAssociatedNotificationSchemes(ByVal asyncResult As System.IAsyncResult) As RemoteScheme()
        ' A fault is rethrown before any unpacking.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same array cast as the blocking form, with Nothing passing through.
        Return CType(results(0),RemoteScheme())
    End Function
    
    '''<remarks/>
    Public Overloads Sub getAssociatedNotificationSchemesAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole)
        ' Forwards with userState set to Nothing.
        Me.getAssociatedNotificationSchemesAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getAssociatedNotificationSchemesAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal userState As Object)
        ' Delegate cached on first async call of this operation.
        If (Me.getAssociatedNotificationSchemesOperationCompleted Is Nothing) Then
            Me.getAssociatedNotificationSchemesOperationCompleted = AddressOf Me.OngetAssociatedNotificationSchemesOperationCompleted
        End If
        ' The scheme array later reaches the handler through the Completed event, not through a
        ' return value.
        Me.InvokeAsync("getAssociatedNotificationSchemes", New Object() {in0, in1}, Me.getAssociatedNotificationSchemesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetAssociatedNotificationSchemesOperationCompleted(ByVal arg As Object)
        ' Without a subscriber, the fetched schemes are discarded.
        If (Not (Me.getAssociatedNotificationSchemesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Forwards Results so the scheme array is available to the handler.
            RaiseEvent getAssociatedNotificationSchemesCompleted(Me, New getAssociatedNotificationSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getAssociatedPermissionSchemes(ByVal in0 As String, ByVal in1 As RemoteProjectRole) As <System.Xml.Serialization.SoapElementAttribute("getAssociatedPermissionSchemesReturn")> RemoteScheme()
        ' Same shape as the notification-scheme query, differing only in the operation name sent
        ' to the service.
        Dim results() As Object = Me.Invoke("getAssociatedPermissionSchemes", New Object() {in0, in1})
        ' Index 0 holds the array; a Nothing reply is returned as Nothing.
        Return CType(results(0),RemoteScheme())
    End Function
    
    '''<remarks/>
    Public Function BegingetAssociatedPermissionSchemes(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking start of the permission-scheme query.
        Return Me.BeginInvoke("getAssociatedPermissionSchemes", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetAssociatedPermissionSchemes(ByVal asyncResult As System.IAsyncResult) As RemoteScheme()
        ' Rethrows any server fault raised during the query.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Unpacks the array exactly as the blocking call does.
        Return CType(results(0),RemoteScheme())
    End Function
    
    '''<remarks/>
    Public Overloads Sub getAssociatedPermissionSchemesAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole)
        ' Shorthand overload with no userState.
        Me.getAssociatedPermissionSchemesAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getAssociatedPermissionSchemesAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal userState As Object)
        ' Builds the completion delegate only once for this operation.
        If (Me.getAssociatedPermissionSchemesOperationCompleted Is Nothing) Then
            Me.getAssociatedPermissionSchemesOperationCompleted = AddressOf Me.OngetAssociatedPermissionSchemesOperationCompleted
        End If
        ' The base class delivers the outcome through the delegate cached above.
        Me.InvokeAsync("getAssociatedPermissionSchemes", New Object() {in0, in1}, Me.getAssociatedPermissionSchemesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetAssociatedPermissionSchemesOperationCompleted(ByVal arg As Object)
        ' Checks for handlers before doing any work.
        If (Not (Me.getAssociatedPermissionSchemesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Passes Results along so the permission schemes reach the handler.
            RaiseEvent getAssociatedPermissionSchemesCompleted(Me, New getAssociatedPermissionSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteProject(ByVal in0 As String, ByVal in1 As String)
        ' Blocks until the deletion request is answered; failure is reported only as an exception,
        ' since nothing is returned.
        Me.Invoke("deleteProject", New Object() {in0, in1})
    End Sub
    
    '''<remarks/>
    Public Function BegindeleteProject(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the deletion asynchronously; pair it with EnddeleteProject.
        Return Me.BeginInvoke("deleteProject", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EnddeleteProject(ByVal asyncResult As System.IAsyncResult)
        ' The only place where an error from the asynchronous deletion becomes visible to
        ' Begin/End callers.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub deleteProjectAsync(ByVal in0 As String, ByVal in1 As String)
        ' Forwards with Nothing as userState.
        Me.deleteProjectAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub deleteProjectAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Caches the deletion completion delegate on first use.
        If (Me.deleteProjectOperationCompleted Is Nothing) Then
            Me.deleteProjectOperationCompleted = AddressOf Me.OndeleteProjectOperationCompleted
        End If
        ' Fire-and-forget unless a deleteProjectCompleted handler is attached.
        Me.InvokeAsync("deleteProject", New Object() {in0, in1}, Me.deleteProjectOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteProjectOperationCompleted(ByVal arg As Object)
        ' When no handler is attached, a failed deletion goes unreported.
        If (Not (Me.deleteProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Status-only args: check Error to learn whether the deletion went through.
            RaiseEvent deleteProjectCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getProjectById(ByVal in0 As String, ByVal in1 As Long) As <System.Xml.Serialization.SoapElementAttribute("getProjectByIdReturn")> RemoteProject
        ' in1 is a Long and is serialized as a 64-bit value, so large identifiers are not
        ' truncated on the client.
        Dim results() As Object = Me.Invoke("getProjectById", New Object() {in0, in1})
        ' Returns whatever project the reply held at index 0, or Nothing if the element was empty.
        Return CType(results(0),RemoteProject)
    End Function
    
    '''<remarks/>
    Public Function BegingetProjectById(ByVal in0 As String, ByVal in1 As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking lookup by the same Long identifier.
        Return Me.BeginInvoke("getProjectById", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetProjectById(ByVal asyncResult As System.IAsyncResult) As RemoteProject
        ' Rethrows any lookup fault before the result is unpacked.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same cast as the blocking form; an unexpected element type raises InvalidCastException.
        Return CType(results(0),RemoteProject)
    End Function
    
    '''<remarks/>
    Public Overloads Sub getProjectByIdAsync(ByVal in0 As String, ByVal in1 As Long)
        ' Forwards with no userState.
        Me.getProjectByIdAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getProjectByIdAsync(ByVal in0 As String, ByVal in1 As Long, ByVal userState As Object)
        ' Lazily creates the lookup completion delegate.
        If (Me.getProjectByIdOperationCompleted Is Nothing) Then
            Me.getProjectByIdOperationCompleted = AddressOf Me.OngetProjectByIdOperationCompleted
        End If
        ' The Long travels boxed in the object array and keeps its 64-bit value.
        Me.InvokeAsync("getProjectById", New Object() {in0, in1}, Me.getProjectByIdOperationCompleted, userState)
    End Sub
    
    Private Sub OngetProjectByIdOperationCompleted(ByVal arg As Object)
        ' The lookup result is discarded when no one subscribes.
        If (Not (Me.getProjectByIdCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results is forwarded so the project can reach the handler.
            RaiseEvent getProjectByIdCompleted(Me, New getProjectByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jirahost.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getVersions(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getVersionsReturn")> RemoteVersion()
        ' Blocking call only; it sends two strings in declaration order and gets back one array
        ' element.
        Dim results() As Object = Me.Invoke("getVersions", New Object() {in0, in1})
        ' The versions array is at index 0, and a Nothing reply passes through unchanged.
        Return CType(results(0),RemoteVersion())
    End Function
    
End Class
