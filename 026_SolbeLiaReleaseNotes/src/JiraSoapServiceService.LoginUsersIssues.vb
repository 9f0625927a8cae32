' Client-side proxy calls that send RPC-style SOAP requests to a remote service for server info,
' groups, login, users, components, issues, available actions, sub-task issue types, configuration
' and projects, and turn each reply into a typed object. Each remote operation is offered in up to
' three forms: a blocking call through Invoke, a Begin/End pair over BeginInvoke and EndInvoke,
' and event-based ...Async overloads. The event-based forms send completion through a private
' handler, which raises a matching ...Completed event. Those handlers depend on per-operation
' delegate fields that are filled on first use and then reused, so that state is shared by every
' async call made on one proxy instance. Arguments travel as an object array in declared parameter
' order, and element 0 of the reply is cast to the declared return type, so argument order and
' return type must match the operation's message.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Completes a call started by the matching Begin method and must receive the IAsyncResult that
    ''' method returned. EndInvoke waits if the reply has not arrived yet and rethrows any error the
    ''' request hit, such as a SOAP fault, so failures surface here rather than in the callback.
    ''' </summary>
    Public Overloads Function EndgetServerInfo(ByVal asyncResult As System.IAsyncResult) As RemoteServerInfo
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' The operation's return value sits at index 0 of the results array. With Option Strict
        ' Off, CType yields Nothing for a nil reply and throws InvalidCastException if the
        ' deserialized object is of another type.
        Return CType(results(0),RemoteServerInfo)
    End Function
    
    ''' <summary>
    ''' Passes Nothing as userState, so the completed event carries no caller token and overlapping
    ''' calls made through this overload cannot be told apart in the handler.
    ''' </summary>
    Public Overloads Sub getServerInfoAsync(ByVal in0 As String)
        Me.getServerInfoAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getServerInfoAsync(ByVal in0 As String, ByVal userState As Object)
        ' The completion delegate is created once per proxy instance and cached in this field;
        ' later calls reuse the same delegate instead of allocating a new one each time.
        If (Me.getServerInfoOperationCompleted Is Nothing) Then
            Me.getServerInfoOperationCompleted = AddressOf Me.OngetServerInfoOperationCompleted
        End If
        ' InvokeAsync returns at once. When the reply or an error arrives, the framework calls the
        ' cached delegate with an InvokeCompletedEventArgs, posted to the synchronization context
        ' captured when this call was made.
        Me.InvokeAsync("getServerInfo", New Object() {in0}, Me.getServerInfoOperationCompleted, userState)
    End Sub
    
    Private Sub OngetServerInfoOperationCompleted(ByVal arg As Object)
        ' In Visual Basic the hidden ...Event field holds the subscribed handlers. When it is
        ' Nothing, nobody is listening, so no event args are built and the finished result is
        ' dropped.
        If (Not (Me.getServerInfoCompletedEvent) Is Nothing) Then
            ' The framework hands the args over as Object, and this cast relies on them being
            ' InvokeCompletedEventArgs.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are forwarded unchanged. A failed or
            ' cancelled call still raises this event, so handlers should check Error and Cancelled
            ' before reading the result.
            RaiseEvent getServerInfoCompleted(Me, New getServerInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' RPC-style SOAP binding with an empty SOAPAction header. The request and response elements
    ''' are qualified by the two namespaces given here, so editing either string changes what the
    ''' server receives and what the deserializer accepts.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getGroup(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getGroupReturn")> RemoteGroup
        ' The array becomes the request's parts in this order, matched to the parameters in0 and
        ' in1. Swapping the values sends each one under the other part.
        Dim results() As Object = Me.Invoke("getGroup", New Object() {in0, in1})
        Return CType(results(0),RemoteGroup)
    End Function
    
    ''' <summary>
    ''' Starts the same getGroup request without blocking. The callback runs when the request
    ''' finishes, and asyncState comes back through the returned IAsyncResult, which must then be
    ''' passed to EndgetGroup.
    ''' </summary>
    Public Function BegingetGroup(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getGroup", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Throws the call's error, if any, instead of returning a group, so wrap it in exception
    ''' handling inside the callback.
    ''' </summary>
    Public Function EndgetGroup(ByVal asyncResult As System.IAsyncResult) As RemoteGroup
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteGroup)
    End Function
    
    ''' <summary>
    ''' Forwards to the three-argument overload with no userState.
    ''' </summary>
    Public Overloads Sub getGroupAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getGroupAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' The cached delegate is shared by every getGroupAsync call on this instance, while userState
    ''' is what separates one pending call from another in the completed event.
    ''' </summary>
    Public Overloads Sub getGroupAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getGroupOperationCompleted Is Nothing) Then
            Me.getGroupOperationCompleted = AddressOf Me.OngetGroupOperationCompleted
        End If
        Me.InvokeAsync("getGroup", New Object() {in0, in1}, Me.getGroupOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Runs for each finished getGroupAsync call, whether it succeeded, failed or was cancelled,
    ''' and wraps the framework's args in the operation-specific getGroupCompletedEventArgs.
    ''' </summary>
    Private Sub OngetGroupOperationCompleted(ByVal arg As Object)
        If (Not (Me.getGroupCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getGroupCompleted(Me, New getGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' SoapElementAttribute names the return element loginReturn, which is the element the
    ''' serializer maps to this function's result. It must agree with the name in the server's
    ''' reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function login(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("loginReturn")> String
        ' The returned string goes back to the caller as is; this method does not store it on the
        ' proxy.
        Dim results() As Object = Me.Invoke("login", New Object() {in0, in1})
        Return CType(results(0),String)
    End Function
    
    ''' <summary>
    ''' Same two strings and order as login, followed by the callback and state that the
    ''' asynchronous pattern needs.
    ''' </summary>
    Public Function Beginlogin(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("login", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Rethrows any failure of the login request, such as a SOAP fault raised by the server.
    ''' </summary>
    Public Function Endlogin(ByVal asyncResult As System.IAsyncResult) As String
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),String)
    End Function
    
    Public Overloads Sub loginAsync(ByVal in0 As String, ByVal in1 As String)
        Me.loginAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' Uses its own delegate field, so login completions never reach the handlers of other
    ''' operations.
    ''' </summary>
    Public Overloads Sub loginAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.loginOperationCompleted Is Nothing) Then
            Me.loginOperationCompleted = AddressOf Me.OnloginOperationCompleted
        End If
        Me.InvokeAsync("login", New Object() {in0, in1}, Me.loginOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Turns a finished login into loginCompletedEventArgs and raises it only when loginCompleted
    ''' has subscribers.
    ''' </summary>
    Private Sub OnloginOperationCompleted(ByVal arg As Object)
        If (Not (Me.loginCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent loginCompleted(Me, New loginCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Two string parts, in0 then in1, with the result mapped from the getUserReturn element into a
    ''' RemoteUser.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getUser(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getUserReturn")> RemoteUser
        Dim results() As Object = Me.Invoke("getUser", New Object() {in0, in1})
        Return CType(results(0),RemoteUser)
    End Function
    
    ''' <summary>
    ''' Non-blocking form of getUser; finish it with EndgetUser on the IAsyncResult this returns.
    ''' </summary>
    Public Function BegingetUser(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getUser", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' A nil reply gives Nothing here rather than an exception, so callers should test the user
    ''' before using it.
    ''' </summary>
    Public Function EndgetUser(ByVal asyncResult As System.IAsyncResult) As RemoteUser
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteUser)
    End Function
    
    Public Overloads Sub getUserAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getUserAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' Lazily binds OngetUserOperationCompleted to the cached field, then queues the request with
    ''' the caller's userState.
    ''' </summary>
    Public Overloads Sub getUserAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getUserOperationCompleted Is Nothing) Then
            Me.getUserOperationCompleted = AddressOf Me.OngetUserOperationCompleted
        End If
        Me.InvokeAsync("getUser", New Object() {in0, in1}, Me.getUserOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Skips all work when no getUserCompleted handler is attached.
    ''' </summary>
    Private Sub OngetUserOperationCompleted(ByVal arg As Object)
        If (Not (Me.getUserCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getUserCompleted(Me, New getUserCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Returns an array decoded from the SOAP-encoded array in the reply. The cast needs the
    ''' deserialized object to be a RemoteComponent array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getComponents(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getComponentsReturn")> RemoteComponent()
        Dim results() As Object = Me.Invoke("getComponents", New Object() {in0, in1})
        ' A nil array in the reply comes back as Nothing rather than an empty array, so callers
        ' should check for Nothing before looping.
        Return CType(results(0),RemoteComponent())
    End Function
    
    Public Function BegingetComponents(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getComponents", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Same cast as the blocking form, applied after EndInvoke has rethrown any failure.
    ''' </summary>
    Public Function EndgetComponents(ByVal asyncResult As System.IAsyncResult) As RemoteComponent()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteComponent())
    End Function
    
    Public Overloads Sub getComponentsAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getComponentsAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' Shares the getComponents delegate field across calls; only userState tells the calls apart
    ''' in getComponentsCompleted.
    ''' </summary>
    Public Overloads Sub getComponentsAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getComponentsOperationCompleted Is Nothing) Then
            Me.getComponentsOperationCompleted = AddressOf Me.OngetComponentsOperationCompleted
        End If
        Me.InvokeAsync("getComponents", New Object() {in0, in1}, Me.getComponentsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetComponentsOperationCompleted(ByVal arg As Object)
        If (Not (Me.getComponentsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getComponentsCompleted(Me, New getComponentsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Five string parts are sent in order in0 to in4. Their positions, not their names in calling
    ''' code, decide which part of the createUser message each value fills.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createUser(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String) As <System.Xml.Serialization.SoapElementAttribute("createUserReturn")> RemoteUser
        ' The array order here must mirror the parameter list; reordering either one alone sends
        ' values under the wrong parts.
        Dim results() As Object = Me.Invoke("createUser", New Object() {in0, in1, in2, in3, in4})
        Return CType(results(0),RemoteUser)
    End Function
    
    ''' <summary>
    ''' Callback and asyncState come after the five operation arguments, following the Begin pattern
    ''' used throughout.
    ''' </summary>
    Public Function BegincreateUser(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("createUser", New Object() {in0, in1, in2, in3, in4}, callback, asyncState)
    End Function
    
    Public Function EndcreateUser(ByVal asyncResult As System.IAsyncResult) As RemoteUser
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteUser)
    End Function
    
    Public Overloads Sub createUserAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String)
        Me.createUserAsync(in0, in1, in2, in3, in4, Nothing)
    End Sub
    
    ''' <summary>
    ''' The sixth argument is the userState token, not part of the SOAP message.
    ''' </summary>
    Public Overloads Sub createUserAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String, ByVal userState As Object)
        If (Me.createUserOperationCompleted Is Nothing) Then
            Me.createUserOperationCompleted = AddressOf Me.OncreateUserOperationCompleted
        End If
        Me.InvokeAsync("createUser", New Object() {in0, in1, in2, in3, in4}, Me.createUserOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateUserOperationCompleted(ByVal arg As Object)
        ' The createUser result is wrapped only when someone subscribes to createUserCompleted.
        If (Not (Me.createUserCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent createUserCompleted(Me, New createUserCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Two string parts, with the reply mapped from getIssueReturn into a RemoteIssue.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssue(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssueReturn")> RemoteIssue
        Dim results() As Object = Me.Invoke("getIssue", New Object() {in0, in1})
        Return CType(results(0),RemoteIssue)
    End Function
    
    Public Function BegingetIssue(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssue", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Completes BegingetIssue; calling it with an IAsyncResult from another Begin method fails,
    ''' because the handle is tied to the request that produced it.
    ''' </summary>
    Public Function EndgetIssue(ByVal asyncResult As System.IAsyncResult) As RemoteIssue
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue)
    End Function
    
    Public Overloads Sub getIssueAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getIssueAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getIssueOperationCompleted Is Nothing) Then
            Me.getIssueOperationCompleted = AddressOf Me.OngetIssueOperationCompleted
        End If
        ' Queues getIssue with the cached completion delegate and the caller's token.
        Me.InvokeAsync("getIssue", New Object() {in0, in1}, Me.getIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssueOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssueCompleted(Me, New getIssueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The RemoteIssue argument is serialized with its SOAP encoding mapping. The RemoteIssue
    ''' returned is a new object read from the reply, not the instance passed in.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createIssue(ByVal in0 As String, ByVal in1 As RemoteIssue) As <System.Xml.Serialization.SoapElementAttribute("createIssueReturn")> RemoteIssue
        ' A string part and a complex-type part go in this order; the serializer writes the
        ' issue's members as nested elements.
        Dim results() As Object = Me.Invoke("createIssue", New Object() {in0, in1})
        Return CType(results(0),RemoteIssue)
    End Function
    
    ''' <summary>
    ''' Non-blocking createIssue; the issue object should not be changed until the call completes,
    ''' since serialization reads it while the request is being sent.
    ''' </summary>
    Public Function BegincreateIssue(ByVal in0 As String, ByVal in1 As RemoteIssue, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("createIssue", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndcreateIssue(ByVal asyncResult As System.IAsyncResult) As RemoteIssue
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue)
    End Function
    
    Public Overloads Sub createIssueAsync(ByVal in0 As String, ByVal in1 As RemoteIssue)
        Me.createIssueAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub createIssueAsync(ByVal in0 As String, ByVal in1 As RemoteIssue, ByVal userState As Object)
        If (Me.createIssueOperationCompleted Is Nothing) Then
            Me.createIssueOperationCompleted = AddressOf Me.OncreateIssueOperationCompleted
        End If
        ' Starts createIssue asynchronously; its outcome reaches createIssueCompleted only through
        ' OncreateIssueOperationCompleted.
        Me.InvokeAsync("createIssue", New Object() {in0, in1}, Me.createIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateIssueOperationCompleted(ByVal arg As Object)
        If (Not (Me.createIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent createIssueCompleted(Me, New createIssueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Returns an array of named objects decoded from the getAvailableActionsReturn element.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getAvailableActions(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getAvailableActionsReturn")> RemoteNamedObject()
        Dim results() As Object = Me.Invoke("getAvailableActions", New Object() {in0, in1})
        ' A nil reply yields Nothing, while an empty encoded array yields a zero-length array, so
        ' both cases need handling.
        Return CType(results(0),RemoteNamedObject())
    End Function
    
    Public Function BegingetAvailableActions(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getAvailableActions", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetAvailableActions(ByVal asyncResult As System.IAsyncResult) As RemoteNamedObject()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteNamedObject())
    End Function
    
    Public Overloads Sub getAvailableActionsAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getAvailableActionsAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' Follows the same lazy delegate setup, keyed to its own field so that completions of
    ''' different operations stay separate.
    ''' </summary>
    Public Overloads Sub getAvailableActionsAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getAvailableActionsOperationCompleted Is Nothing) Then
            Me.getAvailableActionsOperationCompleted = AddressOf Me.OngetAvailableActionsOperationCompleted
        End If
        Me.InvokeAsync("getAvailableActions", New Object() {in0, in1}, Me.getAvailableActionsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetAvailableActionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.getAvailableActionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getAvailableActionsCompleted(Me, New getAvailableActionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Single-part request: only in0 is sent, and the reply is read as a RemoteIssueType array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getSubTaskIssueTypes(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getSubTaskIssueTypesReturn")> RemoteIssueType()
        ' A one-element argument array still has to be passed, because Invoke always takes its
        ' arguments as an array.
        Dim results() As Object = Me.Invoke("getSubTaskIssueTypes", New Object() {in0})
        Return CType(results(0),RemoteIssueType())
    End Function
    
    ''' <summary>
    ''' Single operation argument, then callback and state.
    ''' </summary>
    Public Function BegingetSubTaskIssueTypes(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getSubTaskIssueTypes", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetSubTaskIssueTypes(ByVal asyncResult As System.IAsyncResult) As RemoteIssueType()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Overloads Sub getSubTaskIssueTypesAsync(ByVal in0 As String)
        Me.getSubTaskIssueTypesAsync(in0, Nothing)
    End Sub
    
    ''' <summary>
    ''' The two-argument overload is the one to use when overlapping calls must be matched to their
    ''' results.
    ''' </summary>
    Public Overloads Sub getSubTaskIssueTypesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getSubTaskIssueTypesOperationCompleted Is Nothing) Then
            Me.getSubTaskIssueTypesOperationCompleted = AddressOf Me.OngetSubTaskIssueTypesOperationCompleted
        End If
        Me.InvokeAsync("getSubTaskIssueTypes", New Object() {in0}, Me.getSubTaskIssueTypesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetSubTaskIssueTypesOperationCompleted(ByVal arg As Object)
        ' Raises getSubTaskIssueTypesCompleted only when it has handlers, forwarding error and
        ' cancellation state untouched.
        If (Not (Me.getSubTaskIssueTypesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getSubTaskIssueTypesCompleted(Me, New getSubTaskIssueTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Single-part request whose reply is one RemoteConfiguration object rather than an array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getConfiguration(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getConfigurationReturn")> RemoteConfiguration
        Dim results() As Object = Me.Invoke("getConfiguration", New Object() {in0})
        ' Casts the single returned object; the cast fails if the deserialized reply is of another
        ' type.
        Return CType(results(0),RemoteConfiguration)
    End Function
    
    Public Function BegingetConfiguration(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getConfiguration", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetConfiguration(ByVal asyncResult As System.IAsyncResult) As RemoteConfiguration
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteConfiguration)
    End Function
    
    Public Overloads Sub getConfigurationAsync(ByVal in0 As String)
        Me.getConfigurationAsync(in0, Nothing)
    End Sub
    
    ''' <summary>
    ''' Binds the completion handler on first use and reuses it for every later
    ''' getConfigurationAsync call on this proxy.
    ''' </summary>
    Public Overloads Sub getConfigurationAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getConfigurationOperationCompleted Is Nothing) Then
            Me.getConfigurationOperationCompleted = AddressOf Me.OngetConfigurationOperationCompleted
        End If
        Me.InvokeAsync("getConfiguration", New Object() {in0}, Me.getConfigurationOperationCompleted, userState)
    End Sub
    
    Private Sub OngetConfigurationOperationCompleted(ByVal arg As Object)
        If (Not (Me.getConfigurationCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getConfigurationCompleted(Me, New getConfigurationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Nine parts: six strings followed by a permission scheme and two scheme objects. Each complex
    ''' argument is serialized through its SOAP encoding mapping, in the listed order.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createProject(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String, ByVal in5 As String, ByVal in6 As RemotePermissionScheme, ByVal in7 As RemoteScheme, ByVal in8 As RemoteScheme) As <System.Xml.Serialization.SoapElementAttribute("createProjectReturn")> RemoteProject
        ' Positions 0 to 8 must match in0 to in8; in7 and in8 share the type RemoteScheme, so
        ' swapping them would still compile but send each scheme under the other part.
        Dim results() As Object = Me.Invoke("createProject", New Object() {in0, in1, in2, in3, in4, in5, in6, in7, in8})
        Return CType(results(0),RemoteProject)
    End Function
    
    ''' <summary>
    ''' Callback and asyncState follow all nine operation arguments.
    ''' </summary>
    Public Function BegincreateProject(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String, ByVal in5 As String, ByVal in6 As RemotePermissionScheme, ByVal in7 As RemoteScheme, ByVal in8 As RemoteScheme, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("createProject", New Object() {in0, in1, in2, in3, in4, in5, in6, in7, in8}, callback, asyncState)
    End Function
    
    Public Function EndcreateProject(ByVal asyncResult As System.IAsyncResult) As RemoteProject
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProject)
    End Function
    
    Public Overloads Sub createProjectAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String, ByVal in5 As String, ByVal in6 As RemotePermissionScheme, ByVal in7 As RemoteScheme, ByVal in8 As RemoteScheme)
        Me.createProjectAsync(in0, in1, in2, in3, in4, in5, in6, in7, in8, Nothing)
    End Sub
    
    ''' <summary>
    ''' userState is the tenth argument and travels only to createProjectCompleted, never to the
    ''' server.
    ''' </summary>
    Public Overloads Sub createProjectAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal in4 As String, ByVal in5 As String, ByVal in6 As RemotePermissionScheme, ByVal in7 As RemoteScheme, ByVal in8 As RemoteScheme, ByVal userState As Object)
        If (Me.createProjectOperationCompleted Is Nothing) Then
            Me.createProjectOperationCompleted = AddressOf Me.OncreateProjectOperationCompleted
        End If
        ' The same nine-element array as the blocking call, queued with the cached delegate.
        Me.InvokeAsync("createProject", New Object() {in0, in1, in2, in3, in4, in5, in6, in7, in8}, Me.createProjectOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateProjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.createProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Wraps the finished call in createProjectCompletedEventArgs only when
            ' createProjectCompleted has handlers.
            RaiseEvent createProjectCompleted(Me, New createProjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Sends a string part and a RemoteProject, and returns the project read back from the reply.
    ''' The returned project is a separate object, and the call does not update the instance passed
    ''' as in1.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function updateProject(ByVal in0 As String, ByVal in1 As RemoteProject) As <System.Xml.Serialization.SoapElementAttribute("updateProjectReturn")> RemoteProject
        ' Argument order is in0, then in1, matching the declared parameters.
        Dim results() As Object = Me.Invoke("updateProject", New Object() {in0, in1})
        Return CType(results(0),RemoteProject)
    End Function
    
    ''' <summary>
    ''' Non-blocking updateProject; pair it with EndupdateProject.
    ''' </summary>
    Public Function BeginupdateProject(ByVal in0 As String, ByVal in1 As RemoteProject, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("updateProject", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Rethrows any fault from the update before the cast, so a successful return means the server
    ''' answered with a project or a nil value.
    ''' </summary>
    Public Function EndupdateProject(ByVal asyncResult As System.IAsyncResult) As RemoteProject
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProject)
    End Function
    
    ''' <summary>
    ''' Convenience overload with no userState for callers that never need to tell calls apart.
    ''' </summary>
    Public Overloads Sub updateProjectAsync(ByVal in0 As String, ByVal in1 As RemoteProject)
        Me.updateProjectAsync(in0, in1, Nothing)
    End Sub
    
    ''' <summary>
    ''' Lazily caches the completion delegate for updateProject in its own field, so every call on
    ''' this proxy reuses it.
    ''' </summary>
    Public Overloads Sub updateProjectAsync(ByVal in0 As String, ByVal in1 As RemoteProject, ByVal userState As Object)
        If (Me.updateProjectOperationCompleted Is Nothing) Then
            Me.updateProjectOperationCompleted = AddressOf Me.OnupdateProjectOperationCompleted
        End If
        ' Queues the update; the caller's userState is returned with the completion arguments.
        Me.InvokeAsync("updateProject", New Object() {in0, in1}, Me.updateProjectOperationCompleted, userState)
    End Sub
    
End Class
