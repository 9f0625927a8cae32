' Wraps remote SOAP operations for worklogs, worklog permission checks, resolution dates, issue
' counts and issue searches, user deletion and group updates. Each operation offers up to three
' calling styles on the same HTTP client base. A blocking method sends the request through Invoke
' and casts element 0 of the returned object array. A Begin/End pair splits that call into the
' IAsyncResult pattern, and an Async overload pair starts it through InvokeAsync. That path's
' completion handler wraps the outcome in event args and raises a Completed event. Each completion
' delegate is created on first use and kept in a per-operation field for reuse.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Function BegingetWorklogs(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts getWorklogs without blocking. The returned IAsyncResult must later be passed to
        ' EndgetWorklogs on this same client instance to collect the result or any fault. The name
        ' string is how the base class finds the parameter and return mappings, so it must match
        ' the method that carries the SOAP attribute for this operation.
        Return Me.BeginInvoke("getWorklogs", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetWorklogs(ByVal asyncResult As System.IAsyncResult) As RemoteWorklog()
        ' EndInvoke waits until the request has finished if it is still running. It rethrows any
        ' exception the request raised, such as a SOAP fault, so errors surface here rather than
        ' in the callback.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Element 0 holds the deserialized return value. If it is Nothing, CType passes Nothing
        ' through for an array type, so callers should check for a null array before iterating.
        Return CType(results(0),RemoteWorklog())
    End Function
    
    '''<remarks/>
    Public Overloads Sub getWorklogsAsync(ByVal in0 As String, ByVal in1 As String)
        ' Passing Nothing as userState means a Completed handler cannot tell overlapping calls of
        ' this overload apart. Use the three-argument overload when several requests may be in
        ' flight at once.
        Me.getWorklogsAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getWorklogsAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The delegate is built only when the field is still Nothing. Repeated calls therefore
        ' reuse one instance instead of allocating a new delegate each time.
        If (Me.getWorklogsOperationCompleted Is Nothing) Then
            Me.getWorklogsOperationCompleted = AddressOf Me.OngetWorklogsOperationCompleted
        End If
        ' InvokeAsync returns at once. When the response arrives, the stored delegate runs through
        ' the synchronization context captured at this call, so a caller on a UI thread receives
        ' the Completed event back on that thread.
        Me.InvokeAsync("getWorklogs", New Object() {in0, in1}, Me.getWorklogsOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Bridges the base class completion callback to the public event. The arg value is the
    ''' InvokeCompletedEventArgs that InvokeAsync supplies, which is why it can be cast directly.
    ''' </summary>
    Private Sub OngetWorklogsOperationCompleted(ByVal arg As Object)
        ' The compiler-backed event field stays Nothing until a handler is added. This check skips
        ' building event args when nobody is listening.
        If (Not (Me.getWorklogsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are forwarded unchanged. A failed or
            ' cancelled call still raises the event, so handlers should check Error and Cancelled
            ' before reading the result.
            RaiseEvent getWorklogsCompleted(Me, New getWorklogsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function hasPermissionToCreateWorklog(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("hasPermissionToCreateWorklogReturn")> Boolean
        ' Invoke blocks until the response arrives. It serializes in0 and in1, in parameter order,
        ' into an RPC-style SOAP body and throws a SoapException if the server answers with a
        ' fault.
        Dim results() As Object = Me.Invoke("hasPermissionToCreateWorklog", New Object() {in0, in1})
        ' The boolean comes back boxed in element 0, and CType unboxes it. A Nothing there
        ' converts to False rather than throwing, so a missing value reads the same as a denial.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginhasPermissionToCreateWorklog(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Takes the same arguments as the blocking call plus callback and asyncState. The base
        ' class hands asyncState back through the IAsyncResult. The callback may be Nothing if the
        ' caller will wait on the handle instead.
        Return Me.BeginInvoke("hasPermissionToCreateWorklog", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndhasPermissionToCreateWorklog(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Must receive the IAsyncResult returned by BeginhasPermissionToCreateWorklog. Any fault
        ' raised during the request is rethrown from this call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub hasPermissionToCreateWorklogAsync(ByVal in0 As String, ByVal in1 As String)
        ' Delegates to the three-argument overload with Nothing as userState. Completion is then
        ' reported only through hasPermissionToCreateWorklogCompleted.
        Me.hasPermissionToCreateWorklogAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub hasPermissionToCreateWorklogAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.hasPermissionToCreateWorklogOperationCompleted Is Nothing) Then
            Me.hasPermissionToCreateWorklogOperationCompleted = AddressOf Me.OnhasPermissionToCreateWorklogOperationCompleted
        End If
        ' The operation name must match the name used by the blocking and Begin variants. The base
        ' class uses it to look up the request namespace and the return element name declared on
        ' the blocking method.
        Me.InvokeAsync("hasPermissionToCreateWorklog", New Object() {in0, in1}, Me.hasPermissionToCreateWorklogOperationCompleted, userState)
    End Sub
    
    Private Sub OnhasPermissionToCreateWorklogOperationCompleted(ByVal arg As Object)
        ' Does not allocate event args when no handler is subscribed to
        ' hasPermissionToCreateWorklogCompleted.
        If (Not (Me.hasPermissionToCreateWorklogCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The typed args object receives the whole Results array. Only element 0, the boolean
            ' answer, is meaningful, and only when Error is Nothing and Cancelled is False.
            RaiseEvent hasPermissionToCreateWorklogCompleted(Me, New hasPermissionToCreateWorklogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function hasPermissionToDeleteWorklog(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("hasPermissionToDeleteWorklogReturn")> Boolean
        ' Has the same shape as the create check: two string arguments in and one boolean out. The
        ' boolean is read from the element named by the SoapElementAttribute on the return type.
        Dim results() As Object = Me.Invoke("hasPermissionToDeleteWorklog", New Object() {in0, in1})
        ' A Nothing in element 0 becomes False through CType, so an absent answer is treated as
        ' not permitted.
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginhasPermissionToDeleteWorklog(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the delete-permission check. Keep the returned handle to pass to
        ' EndhasPermissionToDeleteWorklog.
        Return Me.BeginInvoke("hasPermissionToDeleteWorklog", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndhasPermissionToDeleteWorklog(ByVal asyncResult As System.IAsyncResult) As Boolean
        ' Rethrows any fault from the request. If the call is still running, it waits for it to
        ' finish before reading element 0.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub hasPermissionToDeleteWorklogAsync(ByVal in0 As String, ByVal in1 As String)
        Me.hasPermissionToDeleteWorklogAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub hasPermissionToDeleteWorklogAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Each operation has its own completion field. Setting up the delete-permission callback
        ' therefore never replaces the create or update callbacks.
        If (Me.hasPermissionToDeleteWorklogOperationCompleted Is Nothing) Then
            Me.hasPermissionToDeleteWorklogOperationCompleted = AddressOf Me.OnhasPermissionToDeleteWorklogOperationCompleted
        End If
        Me.InvokeAsync("hasPermissionToDeleteWorklog", New Object() {in0, in1}, Me.hasPermissionToDeleteWorklogOperationCompleted, userState)
    End Sub
    
    Private Sub OnhasPermissionToDeleteWorklogOperationCompleted(ByVal arg As Object)
        ' Checks the compiler-backed event field before building args. Without a subscriber the
        ' response is dropped after the request completes.
        If (Not (Me.hasPermissionToDeleteWorklogCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent hasPermissionToDeleteWorklogCompleted(Me, New hasPermissionToDeleteWorklogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function hasPermissionToUpdateWorklog(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("hasPermissionToUpdateWorklogReturn")> Boolean
        ' Blocking update-permission check. Arguments travel as an object array in the same order
        ' as this method's parameters, in0 then in1.
        Dim results() As Object = Me.Invoke("hasPermissionToUpdateWorklog", New Object() {in0, in1})
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Function BeginhasPermissionToUpdateWorklog(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the update-permission check and returns the handle for
        ' EndhasPermissionToUpdateWorklog.
        Return Me.BeginInvoke("hasPermissionToUpdateWorklog", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndhasPermissionToUpdateWorklog(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),Boolean)
    End Function
    
    '''<remarks/>
    Public Overloads Sub hasPermissionToUpdateWorklogAsync(ByVal in0 As String, ByVal in1 As String)
        Me.hasPermissionToUpdateWorklogAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub hasPermissionToUpdateWorklogAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The field is set once and then reused. Calling this overload many times therefore adds
        ' no delegate allocations after the first call.
        If (Me.hasPermissionToUpdateWorklogOperationCompleted Is Nothing) Then
            Me.hasPermissionToUpdateWorklogOperationCompleted = AddressOf Me.OnhasPermissionToUpdateWorklogOperationCompleted
        End If
        Me.InvokeAsync("hasPermissionToUpdateWorklog", New Object() {in0, in1}, Me.hasPermissionToUpdateWorklogOperationCompleted, userState)
    End Sub
    
    Private Sub OnhasPermissionToUpdateWorklogOperationCompleted(ByVal arg As Object)
        ' Skips the event when nothing is listening, so a fire-and-forget call still sends the
        ' request but reports nothing.
        If (Not (Me.hasPermissionToUpdateWorklogCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent hasPermissionToUpdateWorklogCompleted(Me, New hasPermissionToUpdateWorklogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getResolutionDateByKey(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getResolutionDateByKeyReturn")> Date
        ' The XML serializer turns the returned date element into a boxed Date in element 0 before
        ' CType unboxes it.
        Dim results() As Object = Me.Invoke("getResolutionDateByKey", New Object() {in0, in1})
        ' If element 0 is Nothing, CType yields the default Date, midnight on 1 January of year 1,
        ' instead of throwing. A missing date can therefore be detected by comparing with
        ' Date.MinValue.
        Return CType(results(0),Date)
    End Function
    
    '''<remarks/>
    Public Function BegingetResolutionDateByKey(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getResolutionDateByKey", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetResolutionDateByKey(ByVal asyncResult As System.IAsyncResult) As Date
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Applies the same conversion as the blocking call, so a missing value also comes back as
        ' Date.MinValue here.
        Return CType(results(0),Date)
    End Function
    
    '''<remarks/>
    Public Overloads Sub getResolutionDateByKeyAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getResolutionDateByKeyAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getResolutionDateByKeyAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The operation name and argument order must match getResolutionDateByKey's parameters, or
        ' the request is built from the wrong mapping.
        If (Me.getResolutionDateByKeyOperationCompleted Is Nothing) Then
            Me.getResolutionDateByKeyOperationCompleted = AddressOf Me.OngetResolutionDateByKeyOperationCompleted
        End If
        Me.InvokeAsync("getResolutionDateByKey", New Object() {in0, in1}, Me.getResolutionDateByKeyOperationCompleted, userState)
    End Sub
    
    Private Sub OngetResolutionDateByKeyOperationCompleted(ByVal arg As Object)
        If (Not (Me.getResolutionDateByKeyCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getResolutionDateByKeyCompleted(Me, New getResolutionDateByKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getResolutionDateById(ByVal in0 As String, ByVal in1 As Long) As <System.Xml.Serialization.SoapElementAttribute("getResolutionDateByIdReturn")> Date
        ' Differs from the key-based lookup only in that in1 is a Long. It is boxed into the
        ' object array and serialized as a numeric value rather than as text.
        Dim results() As Object = Me.Invoke("getResolutionDateById", New Object() {in0, in1})
        Return CType(results(0),Date)
    End Function
    
    '''<remarks/>
    Public Function BegingetResolutionDateById(ByVal in0 As String, ByVal in1 As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getResolutionDateById", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetResolutionDateById(ByVal asyncResult As System.IAsyncResult) As Date
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Also gives Date.MinValue when element 0 is Nothing, matching the blocking variant.
        Return CType(results(0),Date)
    End Function
    
    '''<remarks/>
    Public Overloads Sub getResolutionDateByIdAsync(ByVal in0 As String, ByVal in1 As Long)
        ' Keeps in1 as a Long through the forwarding call, so no conversion happens before
        ' serialization.
        Me.getResolutionDateByIdAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getResolutionDateByIdAsync(ByVal in0 As String, ByVal in1 As Long, ByVal userState As Object)
        If (Me.getResolutionDateByIdOperationCompleted Is Nothing) Then
            Me.getResolutionDateByIdOperationCompleted = AddressOf Me.OngetResolutionDateByIdOperationCompleted
        End If
        Me.InvokeAsync("getResolutionDateById", New Object() {in0, in1}, Me.getResolutionDateByIdOperationCompleted, userState)
    End Sub
    
    Private Sub OngetResolutionDateByIdOperationCompleted(ByVal arg As Object)
        If (Not (Me.getResolutionDateByIdCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getResolutionDateByIdCompleted(Me, New getResolutionDateByIdCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssueCountForFilter(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssueCountForFilterReturn")> Long
        Dim results() As Object = Me.Invoke("getIssueCountForFilter", New Object() {in0, in1})
        ' A Nothing in element 0 converts to 0. A missing count is then indistinguishable from a
        ' filter that matched no issues.
        Return CType(results(0),Long)
    End Function
    
    '''<remarks/>
    Public Function BegingetIssueCountForFilter(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssueCountForFilter", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetIssueCountForFilter(ByVal asyncResult As System.IAsyncResult) As Long
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Uses the same conversion as the blocking call, so the asynchronous path also maps a
        ' missing count to 0.
        Return CType(results(0),Long)
    End Function
    
    '''<remarks/>
    Public Overloads Sub getIssueCountForFilterAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getIssueCountForFilterAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getIssueCountForFilterAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getIssueCountForFilterOperationCompleted Is Nothing) Then
            Me.getIssueCountForFilterOperationCompleted = AddressOf Me.OngetIssueCountForFilterOperationCompleted
        End If
        Me.InvokeAsync("getIssueCountForFilter", New Object() {in0, in1}, Me.getIssueCountForFilterOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssueCountForFilterOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssueCountForFilterCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssueCountForFilterCompleted(Me, New getIssueCountForFilterCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssuesFromTextSearch(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssuesFromTextSearchReturn")> RemoteIssue()
        Dim results() As Object = Me.Invoke("getIssuesFromTextSearch", New Object() {in0, in1})
        ' Returns whatever array the server sent. CType passes Nothing through for array types, so
        ' callers should handle both Nothing and an empty array.
        Return CType(results(0),RemoteIssue())
    End Function
    
    '''<remarks/>
    Public Function BegingetIssuesFromTextSearch(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssuesFromTextSearch", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetIssuesFromTextSearch(ByVal asyncResult As System.IAsyncResult) As RemoteIssue()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Also may return Nothing, so the same null check applies to results collected through the
        ' Begin/End pair.
        Return CType(results(0),RemoteIssue())
    End Function
    
    '''<remarks/>
    Public Overloads Sub getIssuesFromTextSearchAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getIssuesFromTextSearchAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getIssuesFromTextSearchAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getIssuesFromTextSearchOperationCompleted Is Nothing) Then
            Me.getIssuesFromTextSearchOperationCompleted = AddressOf Me.OngetIssuesFromTextSearchOperationCompleted
        End If
        Me.InvokeAsync("getIssuesFromTextSearch", New Object() {in0, in1}, Me.getIssuesFromTextSearchOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssuesFromTextSearchOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssuesFromTextSearchCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssuesFromTextSearchCompleted(Me, New getIssuesFromTextSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssuesFromTextSearchWithProject(ByVal in0 As String, ByVal in1() As String, ByVal in2 As String, ByVal in3 As Integer) As <System.Xml.Serialization.SoapElementAttribute("getIssuesFromTextSearchWithProjectReturn")> RemoteIssue()
        ' The object array keeps all four values in declaration order: in0, the string array in1,
        ' in2 and the Integer in3. The RPC serializer maps them by position to this method's
        ' parameters, so reordering breaks the request.
        Dim results() As Object = Me.Invoke("getIssuesFromTextSearchWithProject", New Object() {in0, in1, in2, in3})
        Return CType(results(0),RemoteIssue())
    End Function
    
    '''<remarks/>
    Public Function BegingetIssuesFromTextSearchWithProject(ByVal in0 As String, ByVal in1() As String, ByVal in2 As String, ByVal in3 As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Passes the same four values in the same order before callback and asyncState. Those two
        ' are consumed by the base class and are not sent to the server.
        Return Me.BeginInvoke("getIssuesFromTextSearchWithProject", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetIssuesFromTextSearchWithProject(ByVal asyncResult As System.IAsyncResult) As RemoteIssue()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue())
    End Function
    
    '''<remarks/>
    Public Overloads Sub getIssuesFromTextSearchWithProjectAsync(ByVal in0 As String, ByVal in1() As String, ByVal in2 As String, ByVal in3 As Integer)
        ' Forwards all four arguments, plus Nothing as userState, to the five-argument overload.
        Me.getIssuesFromTextSearchWithProjectAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getIssuesFromTextSearchWithProjectAsync(ByVal in0 As String, ByVal in1() As String, ByVal in2 As String, ByVal in3 As Integer, ByVal userState As Object)
        If (Me.getIssuesFromTextSearchWithProjectOperationCompleted Is Nothing) Then
            Me.getIssuesFromTextSearchWithProjectOperationCompleted = AddressOf Me.OngetIssuesFromTextSearchWithProjectOperationCompleted
        End If
        ' The in1 array is placed in the request array by reference. Changes the caller makes to
        ' it before serialization runs may show up in the request.
        Me.InvokeAsync("getIssuesFromTextSearchWithProject", New Object() {in0, in1, in2, in3}, Me.getIssuesFromTextSearchWithProjectOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssuesFromTextSearchWithProjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssuesFromTextSearchWithProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssuesFromTextSearchWithProjectCompleted(Me, New getIssuesFromTextSearchWithProjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssuesFromJqlSearch(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer) As <System.Xml.Serialization.SoapElementAttribute("getIssuesFromJqlSearchReturn")> RemoteIssue()
        ' Three values are sent in parameter order: two strings, then the Integer in2.
        Dim results() As Object = Me.Invoke("getIssuesFromJqlSearch", New Object() {in0, in1, in2})
        Return CType(results(0),RemoteIssue())
    End Function
    
    '''<remarks/>
    Public Function BegingetIssuesFromJqlSearch(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssuesFromJqlSearch", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetIssuesFromJqlSearch(ByVal asyncResult As System.IAsyncResult) As RemoteIssue()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' A Nothing in element 0 passes through CType unchanged, so check for it before iterating
        ' the returned issues.
        Return CType(results(0),RemoteIssue())
    End Function
    
    '''<remarks/>
    Public Overloads Sub getIssuesFromJqlSearchAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer)
        ' Forwards the three arguments with Nothing as userState.
        Me.getIssuesFromJqlSearchAsync(in0, in1, in2, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getIssuesFromJqlSearchAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal userState As Object)
        If (Me.getIssuesFromJqlSearchOperationCompleted Is Nothing) Then
            Me.getIssuesFromJqlSearchOperationCompleted = AddressOf Me.OngetIssuesFromJqlSearchOperationCompleted
        End If
        Me.InvokeAsync("getIssuesFromJqlSearch", New Object() {in0, in1, in2}, Me.getIssuesFromJqlSearchOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssuesFromJqlSearchOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssuesFromJqlSearchCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssuesFromJqlSearchCompleted(Me, New getIssuesFromJqlSearchCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteUser(ByVal in0 As String, ByVal in1 As String)
        ' The result array is discarded because the operation returns no value. The call still
        ' blocks and throws on a fault, which is its only way of reporting failure.
        Me.Invoke("deleteUser", New Object() {in0, in1})
    End Sub
    
    '''<remarks/>
    Public Function BegindeleteUser(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("deleteUser", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Sub EnddeleteUser(ByVal asyncResult As System.IAsyncResult)
        ' The return value is ignored for the same reason. Calling EndInvoke still matters because
        ' it completes the operation and rethrows any fault.
        Me.EndInvoke(asyncResult)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub deleteUserAsync(ByVal in0 As String, ByVal in1 As String)
        Me.deleteUserAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub deleteUserAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Creates the completion delegate on first use, like every other operation here, and keeps
        ' it in the deleteUser field.
        If (Me.deleteUserOperationCompleted Is Nothing) Then
            Me.deleteUserOperationCompleted = AddressOf Me.OndeleteUserOperationCompleted
        End If
        Me.InvokeAsync("deleteUser", New Object() {in0, in1}, Me.deleteUserOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteUserOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteUserCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Uses plain AsyncCompletedEventArgs because there is no result to carry. Handlers
            ' receive only Error, Cancelled and UserState, so success means Error is Nothing and
            ' Cancelled is False.
            RaiseEvent deleteUserCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function updateGroup(ByVal in0 As String, ByVal in1 As RemoteGroup) As <System.Xml.Serialization.SoapElementAttribute("updateGroupReturn")> RemoteGroup
        ' Sends in0 and the RemoteGroup in1, serialized as an RPC SOAP element. Only the group
        ' deserialized from the response is returned.
        Dim results() As Object = Me.Invoke("updateGroup", New Object() {in0, in1})
        ' The result is the object built from the response, not the in1 instance the caller passed
        ' in.
        Return CType(results(0),RemoteGroup)
    End Function
    
    '''<remarks/>
    Public Function BeginupdateGroup(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts updateGroup asynchronously. The returned IAsyncResult is the handle a caller must
        ' keep to collect the updated group once the call completes.
        Return Me.BeginInvoke("updateGroup", New Object() {in0, in1}, callback, asyncState)
    End Function
    
End Class
