' Exposes remote SOAP operations on projects, priorities, resolutions, issue types, statuses and
' project roles as methods of a client proxy that gets its transport from SoapHttpClientProtocol.
' Each operation comes in three forms, and all three hand the same operation name and positional
' argument array to the base class. The blocking form uses Invoke, the Begin/End pair uses
' BeginInvoke and EndInvoke, and the event-based form uses InvokeAsync. The event-based form
' caches a completion delegate in a per-operation field, and that delegate turns the base class's
' InvokeCompletedEventArgs into the operation's own completed event. Operations that return a
' value take it from the first element of the object array the base class returns.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Runs when an InvokeAsync call for updateProject finishes; arg is the
    ''' InvokeCompletedEventArgs that the base class passes to the cached delegate. The check on the
    ''' event's backing field skips the cast and the allocation when no handler is subscribed.
    ''' RaiseEvent alone would simply do nothing in that case.
    ''' </summary>
    Private Sub OnupdateProjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.updateProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are copied across unchanged, so the handler
            ' sees exactly the outcome the base class recorded, including the userState the caller
            ' supplied.
            RaiseEvent updateProjectCompleted(Me, New updateProjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The empty SOAPAction and the RPC attribute make the call use SOAP encoding, with the request
    ''' written in one namespace and the reply read in another. The name passed to Invoke below must
    ''' equal this method's name, because the base class finds the call's serialization metadata by
    ''' that name. Renaming one without the other breaks all three call forms.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getProjectByKey(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getProjectByKeyReturn")> RemoteProject
        ' Invoke blocks until the reply arrives and serializes in0 and in1 in array order. A SOAP
        ' fault from the server surfaces here as a thrown exception, not as a returned value.
        Dim results() As Object = Me.Invoke("getProjectByKey", New Object() {in0, in1})
        ' With no out parameters, the return value is the only element, at index 0. CType on a
        ' Nothing element yields Nothing, so a nil reply reaches the caller as Nothing instead of
        ' an error.
        Return CType(results(0),RemoteProject)
    End Function
    
    ''' <summary>
    ''' Returns as soon as the request is started; callback runs when the reply is in. The caller
    ''' must pass the returned IAsyncResult to EndgetProjectByKey to get the project or the
    ''' exception.
    ''' </summary>
    Public Function BegingetProjectByKey(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getProjectByKey", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetProjectByKey(ByVal asyncResult As System.IAsyncResult) As RemoteProject
        ' EndInvoke waits if the call has not finished yet, and rethrows any fault or transport
        ' error from the call here.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProject)
    End Function
    
    ''' <summary>
    ''' Passing Nothing as userState means the completed event cannot tell this call apart from
    ''' others started the same way.
    ''' </summary>
    Public Overloads Sub getProjectByKeyAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getProjectByKeyAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getProjectByKeyAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The delegate is created once and kept in the field, so later calls reuse the same
        ' instance instead of allocating a new one each time.
        If (Me.getProjectByKeyOperationCompleted Is Nothing) Then
            Me.getProjectByKeyOperationCompleted = AddressOf Me.OngetProjectByKeyOperationCompleted
        End If
        ' InvokeAsync returns at once. When the reply or an error arrives, the base class calls
        ' the cached delegate, which raises getProjectByKeyCompleted. userState comes back in the
        ' event args and is also the key CancelAsync uses.
        Me.InvokeAsync("getProjectByKey", New Object() {in0, in1}, Me.getProjectByKeyOperationCompleted, userState)
    End Sub
    
    Private Sub OngetProjectByKeyOperationCompleted(ByVal arg As Object)
        If (Not (Me.getProjectByKeyCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getProjectByKeyCompleted(Me, New getProjectByKeyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' A Sub operation: the reply carries no return value, so the object array from Invoke is
    ''' discarded. The RemoteProject in in1 is serialized as a SOAP-encoded structure in second
    ''' position.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub removeAllRoleActorsByProject(ByVal in0 As String, ByVal in1 As RemoteProject)
        Me.Invoke("removeAllRoleActorsByProject", New Object() {in0, in1})
    End Sub
    
    Public Function BeginremoveAllRoleActorsByProject(ByVal in0 As String, ByVal in1 As RemoteProject, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("removeAllRoleActorsByProject", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' EndInvoke must still be called with the IAsyncResult. It completes the call and rethrows any
    ''' fault, even though there is nothing to return.
    ''' </summary>
    Public Sub EndremoveAllRoleActorsByProject(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub removeAllRoleActorsByProjectAsync(ByVal in0 As String, ByVal in1 As RemoteProject)
        Me.removeAllRoleActorsByProjectAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub removeAllRoleActorsByProjectAsync(ByVal in0 As String, ByVal in1 As RemoteProject, ByVal userState As Object)
        If (Me.removeAllRoleActorsByProjectOperationCompleted Is Nothing) Then
            Me.removeAllRoleActorsByProjectOperationCompleted = AddressOf Me.OnremoveAllRoleActorsByProjectOperationCompleted
        End If
        Me.InvokeAsync("removeAllRoleActorsByProject", New Object() {in0, in1}, Me.removeAllRoleActorsByProjectOperationCompleted, userState)
    End Sub
    
    Private Sub OnremoveAllRoleActorsByProjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.removeAllRoleActorsByProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' There is no result to carry, so plain AsyncCompletedEventArgs is raised and
            ' invokeArgs.Results is dropped; handlers can only inspect Error, Cancelled and
            ' UserState.
            RaiseEvent removeAllRoleActorsByProjectCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getPriorities(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getPrioritiesReturn")> RemotePriority()
        ' The server's reply is deserialized into the declared return type, so results(0) already
        ' holds a RemotePriority array and the cast only changes the static type.
        Dim results() As Object = Me.Invoke("getPriorities", New Object() {in0})
        ' A nil reply becomes Nothing here, which is distinct from a zero-length array when the
        ' server returns no priorities.
        Return CType(results(0),RemotePriority())
    End Function
    
    Public Function BegingetPriorities(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getPriorities", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetPriorities(ByVal asyncResult As System.IAsyncResult) As RemotePriority()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemotePriority())
    End Function
    
    ''' <summary>
    ''' Passes Nothing as userState, as the other single-argument overloads below do.
    ''' </summary>
    Public Overloads Sub getPrioritiesAsync(ByVal in0 As String)
        Me.getPrioritiesAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getPrioritiesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getPrioritiesOperationCompleted Is Nothing) Then
            Me.getPrioritiesOperationCompleted = AddressOf Me.OngetPrioritiesOperationCompleted
        End If
        Me.InvokeAsync("getPriorities", New Object() {in0}, Me.getPrioritiesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetPrioritiesOperationCompleted(ByVal arg As Object)
        If (Not (Me.getPrioritiesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' getPrioritiesCompletedEventArgs gets the raw Results array, so reading the
            ' priorities out of it happens inside that args type, not here.
            RaiseEvent getPrioritiesCompleted(Me, New getPrioritiesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getResolutions(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getResolutionsReturn")> RemoteResolution()
        ' Same blocking path as getPriorities: in0 is the only argument sent, and the reply
        ' element named getResolutionsReturn is read back as a RemoteResolution array.
        Dim results() As Object = Me.Invoke("getResolutions", New Object() {in0})
        Return CType(results(0),RemoteResolution())
    End Function
    
    Public Function BegingetResolutions(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Uses the same operation name as the synchronous method, so BeginInvoke reuses that
        ' method's SOAP attribute for serialization.
        Return Me.BeginInvoke("getResolutions", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetResolutions(ByVal asyncResult As System.IAsyncResult) As RemoteResolution()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteResolution())
    End Function
    
    Public Overloads Sub getResolutionsAsync(ByVal in0 As String)
        Me.getResolutionsAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getResolutionsAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getResolutionsOperationCompleted Is Nothing) Then
            Me.getResolutionsOperationCompleted = AddressOf Me.OngetResolutionsOperationCompleted
        End If
        Me.InvokeAsync("getResolutions", New Object() {in0}, Me.getResolutionsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetResolutionsOperationCompleted(ByVal arg As Object)
        If (Not (Me.getResolutionsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Raised on the thread the base class uses for completion, after the cached delegate
            ' has been invoked with the finished call's InvokeCompletedEventArgs.
            RaiseEvent getResolutionsCompleted(Me, New getResolutionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssueTypes(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssueTypesReturn")> RemoteIssueType()
        ' Sends in0 alone. A fault thrown inside Invoke means the cast on the next line is never
        ' reached.
        Dim results() As Object = Me.Invoke("getIssueTypes", New Object() {in0})
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Function BegingetIssueTypes(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssueTypes", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetIssueTypes(ByVal asyncResult As System.IAsyncResult) As RemoteIssueType()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Overloads Sub getIssueTypesAsync(ByVal in0 As String)
        Me.getIssueTypesAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getIssueTypesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getIssueTypesOperationCompleted Is Nothing) Then
            Me.getIssueTypesOperationCompleted = AddressOf Me.OngetIssueTypesOperationCompleted
        End If
        ' Each call starts its own request. Several may be outstanding at once, and the shared
        ' cached delegate routes every completion to getIssueTypesCompleted.
        Me.InvokeAsync("getIssueTypes", New Object() {in0}, Me.getIssueTypesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssueTypesOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssueTypesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssueTypesCompleted(Me, New getIssueTypesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getStatuses(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getStatusesReturn")> RemoteStatus()
        ' The result comes back as a RemoteStatus array. If the cast target does not match the
        ' declared return type, the call fails with InvalidCastException at runtime rather than at
        ' compile time.
        Dim results() As Object = Me.Invoke("getStatuses", New Object() {in0})
        Return CType(results(0),RemoteStatus())
    End Function
    
    Public Function BegingetStatuses(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getStatuses", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetStatuses(ByVal asyncResult As System.IAsyncResult) As RemoteStatus()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteStatus())
    End Function
    
    Public Overloads Sub getStatusesAsync(ByVal in0 As String)
        Me.getStatusesAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getStatusesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getStatusesOperationCompleted Is Nothing) Then
            Me.getStatusesOperationCompleted = AddressOf Me.OngetStatusesOperationCompleted
        End If
        ' The completion for this request flows through OngetStatusesOperationCompleted, which
        ' ignores the call unless a handler is attached to getStatusesCompleted.
        Me.InvokeAsync("getStatuses", New Object() {in0}, Me.getStatusesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetStatusesOperationCompleted(ByVal arg As Object)
        If (Not (Me.getStatusesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getStatusesCompleted(Me, New getStatusesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getProjectRoles(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getProjectRolesReturn")> RemoteProjectRole()
        ' Returns every role the server reports as an array; getProjectRole below fetches one role
        ' by a Long argument instead.
        Dim results() As Object = Me.Invoke("getProjectRoles", New Object() {in0})
        Return CType(results(0),RemoteProjectRole())
    End Function
    
    Public Function BegingetProjectRoles(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getProjectRoles", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetProjectRoles(ByVal asyncResult As System.IAsyncResult) As RemoteProjectRole()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProjectRole())
    End Function
    
    Public Overloads Sub getProjectRolesAsync(ByVal in0 As String)
        Me.getProjectRolesAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getProjectRolesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getProjectRolesOperationCompleted Is Nothing) Then
            Me.getProjectRolesOperationCompleted = AddressOf Me.OngetProjectRolesOperationCompleted
        End If
        Me.InvokeAsync("getProjectRoles", New Object() {in0}, Me.getProjectRolesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetProjectRolesOperationCompleted(ByVal arg As Object)
        If (Not (Me.getProjectRolesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getProjectRolesCompleted(Me, New getProjectRolesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getProjectRole(ByVal in0 As String, ByVal in1 As Long) As <System.Xml.Serialization.SoapElementAttribute("getProjectRoleReturn")> RemoteProjectRole
        ' in1 is a Long boxed into the object array, and it is serialized as a 64-bit integer in
        ' second position after in0.
        Dim results() As Object = Me.Invoke("getProjectRole", New Object() {in0, in1})
        Return CType(results(0),RemoteProjectRole)
    End Function
    
    Public Function BegingetProjectRole(ByVal in0 As String, ByVal in1 As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getProjectRole", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetProjectRole(ByVal asyncResult As System.IAsyncResult) As RemoteProjectRole
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProjectRole)
    End Function
    
    Public Overloads Sub getProjectRoleAsync(ByVal in0 As String, ByVal in1 As Long)
        Me.getProjectRoleAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getProjectRoleAsync(ByVal in0 As String, ByVal in1 As Long, ByVal userState As Object)
        If (Me.getProjectRoleOperationCompleted Is Nothing) Then
            Me.getProjectRoleOperationCompleted = AddressOf Me.OngetProjectRoleOperationCompleted
        End If
        ' The Long in1 is boxed afresh for each call, so changing the caller's variable after this
        ' returns does not affect the request.
        Me.InvokeAsync("getProjectRole", New Object() {in0, in1}, Me.getProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OngetProjectRoleOperationCompleted(ByVal arg As Object)
        If (Not (Me.getProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getProjectRoleCompleted(Me, New getProjectRoleCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getProjectRoleActors(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As RemoteProject) As <System.Xml.Serialization.SoapElementAttribute("getProjectRoleActorsReturn")> RemoteProjectRoleActors
        ' The array order (in0, then the RemoteProjectRole, then the RemoteProject) must match the
        ' parameter order, because the serializer maps elements to SOAP parameters by position.
        Dim results() As Object = Me.Invoke("getProjectRoleActors", New Object() {in0, in1, in2})
        ' The return type here is RemoteProjectRoleActors, which differs from the RemoteRoleActors
        ' returned by getDefaultRoleActors. Each cast must name its own operation's type.
        Return CType(results(0),RemoteProjectRoleActors)
    End Function
    
    Public Function BegingetProjectRoleActors(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As RemoteProject, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getProjectRoleActors", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Function EndgetProjectRoleActors(ByVal asyncResult As System.IAsyncResult) As RemoteProjectRoleActors
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProjectRoleActors)
    End Function
    
    Public Overloads Sub getProjectRoleActorsAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As RemoteProject)
        Me.getProjectRoleActorsAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub getProjectRoleActorsAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As RemoteProject, ByVal userState As Object)
        If (Me.getProjectRoleActorsOperationCompleted Is Nothing) Then
            Me.getProjectRoleActorsOperationCompleted = AddressOf Me.OngetProjectRoleActorsOperationCompleted
        End If
        ' Both complex arguments go into the array by reference, and they are serialized when the
        ' request is written.
        Me.InvokeAsync("getProjectRoleActors", New Object() {in0, in1, in2}, Me.getProjectRoleActorsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetProjectRoleActorsOperationCompleted(ByVal arg As Object)
        If (Not (Me.getProjectRoleActorsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getProjectRoleActorsCompleted(Me, New getProjectRoleActorsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getDefaultRoleActors(ByVal in0 As String, ByVal in1 As RemoteProjectRole) As <System.Xml.Serialization.SoapElementAttribute("getDefaultRoleActorsReturn")> RemoteRoleActors
        ' Sends a role without a project and casts the reply to RemoteRoleActors; the
        ' project-specific variant above takes the project as a third argument.
        Dim results() As Object = Me.Invoke("getDefaultRoleActors", New Object() {in0, in1})
        Return CType(results(0),RemoteRoleActors)
    End Function
    
    Public Function BegingetDefaultRoleActors(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getDefaultRoleActors", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetDefaultRoleActors(ByVal asyncResult As System.IAsyncResult) As RemoteRoleActors
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteRoleActors)
    End Function
    
    Public Overloads Sub getDefaultRoleActorsAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole)
        Me.getDefaultRoleActorsAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getDefaultRoleActorsAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal userState As Object)
        If (Me.getDefaultRoleActorsOperationCompleted Is Nothing) Then
            Me.getDefaultRoleActorsOperationCompleted = AddressOf Me.OngetDefaultRoleActorsOperationCompleted
        End If
        Me.InvokeAsync("getDefaultRoleActors", New Object() {in0, in1}, Me.getDefaultRoleActorsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetDefaultRoleActorsOperationCompleted(ByVal arg As Object)
        If (Not (Me.getDefaultRoleActorsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results is handed to getDefaultRoleActorsCompletedEventArgs as the untyped array,
            ' and the args type extracts the RemoteRoleActors.
            RaiseEvent getDefaultRoleActorsCompleted(Me, New getDefaultRoleActorsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub removeAllRoleActorsByNameAndType(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        ' All three arguments are Strings, so swapping two of them still compiles but sends the
        ' values in the wrong SOAP positions. Nothing is returned.
        Me.Invoke("removeAllRoleActorsByNameAndType", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BeginremoveAllRoleActorsByNameAndType(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("removeAllRoleActorsByNameAndType", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EndremoveAllRoleActorsByNameAndType(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub removeAllRoleActorsByNameAndTypeAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        Me.removeAllRoleActorsByNameAndTypeAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub removeAllRoleActorsByNameAndTypeAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal userState As Object)
        If (Me.removeAllRoleActorsByNameAndTypeOperationCompleted Is Nothing) Then
            Me.removeAllRoleActorsByNameAndTypeOperationCompleted = AddressOf Me.OnremoveAllRoleActorsByNameAndTypeOperationCompleted
        End If
        ' The three strings go in the same order as in the synchronous call, and completion raises
        ' removeAllRoleActorsByNameAndTypeCompleted with no result.
        Me.InvokeAsync("removeAllRoleActorsByNameAndType", New Object() {in0, in1, in2}, Me.removeAllRoleActorsByNameAndTypeOperationCompleted, userState)
    End Sub
    
    Private Sub OnremoveAllRoleActorsByNameAndTypeOperationCompleted(ByVal arg As Object)
        If (Not (Me.removeAllRoleActorsByNameAndTypeCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent removeAllRoleActorsByNameAndTypeCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteProjectRole(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As Boolean)
        ' in2 is a Boolean boxed into the object array and sent third, after the role structure in
        ' in1.
        Me.Invoke("deleteProjectRole", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BegindeleteProjectRole(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("deleteProjectRole", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EnddeleteProjectRole(ByVal asyncResult As System.IAsyncResult)
        ' Completes the call and rethrows any server fault. A delete that fails on the server
        ' shows up only here, not in BegindeleteProjectRole.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub deleteProjectRoleAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As Boolean)
        Me.deleteProjectRoleAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub deleteProjectRoleAsync(ByVal in0 As String, ByVal in1 As RemoteProjectRole, ByVal in2 As Boolean, ByVal userState As Object)
        If (Me.deleteProjectRoleOperationCompleted Is Nothing) Then
            Me.deleteProjectRoleOperationCompleted = AddressOf Me.OndeleteProjectRoleOperationCompleted
        End If
        Me.InvokeAsync("deleteProjectRole", New Object() {in0, in1, in2}, Me.deleteProjectRoleOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteProjectRoleOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteProjectRoleCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Like the other Sub operations, this reports only Error, Cancelled and UserState, so
            ' a handler learns whether the delete succeeded only by checking that Error is Nothing
            ' and Cancelled is False.
            RaiseEvent deleteProjectRoleCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
End Class
