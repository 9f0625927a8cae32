' Client-side proxy methods that send remote procedure calls as SOAP over HTTP and turn the
' replies back into typed values. They cover group update and deletion, custom-field refresh,
' saved filters, attachments, projects, security schemes, versions and issue searches. Each
' operation comes in up to three calling styles, all ending in the base protocol class: a blocking
' method built on Invoke, a Begin/End pair built on BeginInvoke and EndInvoke, and an event-driven
' Async method built on InvokeAsync. The operation name string handed to the base class must match
' the blocking method that carries the SOAP attribute, because the Begin, End and Async forms
' reuse that method's metadata. Each Async form keeps one completion delegate per operation in an
' instance field, created on first use. Its completion handler turns the raw outcome into that
' operation's Completed event.
Option Strict Off
Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Completes an updateGroup call started with BeginInvoke. EndInvoke blocks until the reply
    ''' arrives and rethrows any failure from the call, so errors surface here and not at the Begin
    ''' call. Element 0 of the returned array holds the deserialized return value.
    ''' </summary>
    Public Function EndupdateGroup(ByVal asyncResult As System.IAsyncResult) As RemoteGroup
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' CType on an Object holding Nothing yields Nothing, so a reply without a group comes back
        ' as Nothing instead of raising an exception.
        Return CType(results(0),RemoteGroup)
    End Function
    
    ''' <summary>
    ''' Passes Nothing as the user state. Callers that start several calls at once and must tell
    ''' their completions apart should use the overload that takes userState.
    ''' </summary>
    Public Overloads Sub updateGroupAsync(ByVal in0 As String, ByVal in1 As RemoteGroup)
        Me.updateGroupAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub updateGroupAsync(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal userState As Object)
        ' The completion delegate is built once per proxy instance and reused by every later
        ' updateGroup Async call, so repeated calls allocate no new delegate.
        If (Me.updateGroupOperationCompleted Is Nothing) Then
            Me.updateGroupOperationCompleted = AddressOf Me.OnupdateGroupOperationCompleted
        End If
        ' InvokeAsync returns at once. The base class captures the caller's synchronization
        ' context here, so a caller on a UI thread receives OnupdateGroupOperationCompleted on
        ' that thread. The userState travels with the call and is also the token that CancelAsync
        ' accepts.
        Me.InvokeAsync("updateGroup", New Object() {in0, in1}, Me.updateGroupOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Receives the InvokeCompletedEventArgs that the base class posts when the call finishes,
    ''' fails or is cancelled.
    ''' </summary>
    Private Sub OnupdateGroupOperationCompleted(ByVal arg As Object)
        ' The check reads the event's implicit backing delegate, which VB names with the Event
        ' suffix. When no handler is attached, the outcome is dropped, including any error.
        If (Not (Me.updateGroupCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are copied into this operation's own event
            ' args type. A failure reaches handlers through Error instead of being thrown here.
            RaiseEvent updateGroupCompleted(Me, New updateGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' RPC-style SOAP binding with an empty SOAPAction. The request and response elements use
    ''' different XML namespaces, and changing either can stop requests or replies from matching
    ''' what the server uses.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub deleteGroup(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        ' Arguments are packed in declaration order and serialized by position against this
        ' method's parameters, so the array must follow the signature. Nothing is returned, but a
        ' SOAP fault still raises an exception from Invoke.
        Me.Invoke("deleteGroup", New Object() {in0, in1, in2})
    End Sub
    
    ''' <summary>
    ''' Starts deleteGroup without blocking. The callback runs when the call finishes, and
    ''' asyncState comes back on the IAsyncResult. EnddeleteGroup must be called with that result to
    ''' learn whether the call failed.
    ''' </summary>
    Public Function BegindeleteGroup(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("deleteGroup", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    ''' <summary>
    ''' Even with no return value, EndInvoke is needed to wait for completion and to rethrow any
    ''' error from the call.
    ''' </summary>
    Public Sub EnddeleteGroup(ByVal asyncResult As System.IAsyncResult)
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub deleteGroupAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String)
        Me.deleteGroupAsync(in0, in1, in2, Nothing)
    End Sub
    
    ''' <summary>
    ''' Uses the same lazy delegate setup as the other Async methods. Each operation has its own
    ''' delegate field, so completions route to the matching handler.
    ''' </summary>
    Public Overloads Sub deleteGroupAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal userState As Object)
        If (Me.deleteGroupOperationCompleted Is Nothing) Then
            Me.deleteGroupOperationCompleted = AddressOf Me.OndeleteGroupOperationCompleted
        End If
        Me.InvokeAsync("deleteGroup", New Object() {in0, in1, in2}, Me.deleteGroupOperationCompleted, userState)
    End Sub
    
    Private Sub OndeleteGroupOperationCompleted(ByVal arg As Object)
        If (Not (Me.deleteGroupCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' deleteGroup has no result, so the plain AsyncCompletedEventArgs is used and
            ' invokeArgs.Results is not forwarded. Handlers learn the outcome only from Error and
            ' Cancelled.
            RaiseEvent deleteGroupCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' refreshCustomFields sends a single string and expects no return element, under the same
    ''' namespaces as the other operations.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub refreshCustomFields(ByVal in0 As String)
        Me.Invoke("refreshCustomFields", New Object() {in0})
    End Sub
    
    Public Function BeginrefreshCustomFields(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The one-element argument array must match the single parameter of refreshCustomFields,
        ' whose metadata BeginInvoke looks up by name.
        Return Me.BeginInvoke("refreshCustomFields", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Sub EndrefreshCustomFields(ByVal asyncResult As System.IAsyncResult)
        ' Called only for its side effects: waiting for the call and rethrowing a failure.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub refreshCustomFieldsAsync(ByVal in0 As String)
        Me.refreshCustomFieldsAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub refreshCustomFieldsAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.refreshCustomFieldsOperationCompleted Is Nothing) Then
            Me.refreshCustomFieldsOperationCompleted = AddressOf Me.OnrefreshCustomFieldsOperationCompleted
        End If
        Me.InvokeAsync("refreshCustomFields", New Object() {in0}, Me.refreshCustomFieldsOperationCompleted, userState)
    End Sub
    
    Private Sub OnrefreshCustomFieldsOperationCompleted(ByVal arg As Object)
        If (Not (Me.refreshCustomFieldsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' As with deleteGroup, no result is carried, so handlers check only Error and
            ' Cancelled.
            RaiseEvent refreshCustomFieldsCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' SoapElementAttribute on the return value names the reply element getSavedFiltersReturn. The
    ''' deserializer reads that element to build the RemoteFilter array.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getSavedFilters(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getSavedFiltersReturn")> RemoteFilter()
        Dim results() As Object = Me.Invoke("getSavedFilters", New Object() {in0})
        ' If the reply carries no array, element 0 is Nothing and the cast returns Nothing, not an
        ' empty array. Callers should check for Nothing before looping.
        Return CType(results(0),RemoteFilter())
    End Function
    
    Public Function BegingetSavedFilters(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getSavedFilters", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetSavedFilters(ByVal asyncResult As System.IAsyncResult) As RemoteFilter()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Applies the same cast as the blocking form, so a missing array again yields Nothing.
        Return CType(results(0),RemoteFilter())
    End Function
    
    Public Overloads Sub getSavedFiltersAsync(ByVal in0 As String)
        Me.getSavedFiltersAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getSavedFiltersAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getSavedFiltersOperationCompleted Is Nothing) Then
            Me.getSavedFiltersOperationCompleted = AddressOf Me.OngetSavedFiltersOperationCompleted
        End If
        ' The completion for this call arrives through OngetSavedFiltersOperationCompleted via the
        ' delegate cached just above.
        Me.InvokeAsync("getSavedFilters", New Object() {in0}, Me.getSavedFiltersOperationCompleted, userState)
    End Sub
    
    Private Sub OngetSavedFiltersOperationCompleted(ByVal arg As Object)
        If (Not (Me.getSavedFiltersCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Unlike the operations with no return value, Results is forwarded so the typed args
            ' can hand the filters to handlers.
            RaiseEvent getSavedFiltersCompleted(Me, New getSavedFiltersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Sends two strings and two string arrays and reads a Boolean from the element named
    ''' addBase64EncodedAttachmentsToIssueReturn.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addBase64EncodedAttachmentsToIssue(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As String) As <System.Xml.Serialization.SoapElementAttribute("addBase64EncodedAttachmentsToIssueReturn")> Boolean
        ' The two arrays go as separate elements and are serialized as two independent arrays. For
        ' example, in2 and in3 with two entries each still give a four-element object array {in0,
        ' in1, in2, in3}.
        Dim results() As Object = Me.Invoke("addBase64EncodedAttachmentsToIssue", New Object() {in0, in1, in2, in3})
        ' CType of Nothing to Boolean gives False, so an empty return element reads the same as a
        ' server answer of false.
        Return CType(results(0),Boolean)
    End Function
    
    Public Function BeginaddBase64EncodedAttachmentsToIssue(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("addBase64EncodedAttachmentsToIssue", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    Public Function EndaddBase64EncodedAttachmentsToIssue(ByVal asyncResult As System.IAsyncResult) As Boolean
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Uses the same Boolean conversion as the blocking form, so False here can also mean an
        ' empty return element.
        Return CType(results(0),Boolean)
    End Function
    
    Public Overloads Sub addBase64EncodedAttachmentsToIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As String)
        Me.addBase64EncodedAttachmentsToIssueAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    Public Overloads Sub addBase64EncodedAttachmentsToIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2() As String, ByVal in3() As String, ByVal userState As Object)
        If (Me.addBase64EncodedAttachmentsToIssueOperationCompleted Is Nothing) Then
            Me.addBase64EncodedAttachmentsToIssueOperationCompleted = AddressOf Me.OnaddBase64EncodedAttachmentsToIssueOperationCompleted
        End If
        Me.InvokeAsync("addBase64EncodedAttachmentsToIssue", New Object() {in0, in1, in2, in3}, Me.addBase64EncodedAttachmentsToIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddBase64EncodedAttachmentsToIssueOperationCompleted(ByVal arg As Object)
        If (Not (Me.addBase64EncodedAttachmentsToIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results is forwarded so handlers can read the Boolean outcome, unless Error or
            ' Cancelled is set.
            RaiseEvent addBase64EncodedAttachmentsToIssueCompleted(Me, New addBase64EncodedAttachmentsToIssueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Sends a RemoteProject and receives one back. The returned object is built by the
    ''' deserializer from the reply, so it is a separate instance from in1.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createProjectFromObject(ByVal in0 As String, ByVal in1 As RemoteProject) As <System.Xml.Serialization.SoapElementAttribute("createProjectFromObjectReturn")> RemoteProject
        Dim results() As Object = Me.Invoke("createProjectFromObject", New Object() {in0, in1})
        ' Server-side values that in1 did not carry appear only on this returned object.
        Return CType(results(0),RemoteProject)
    End Function
    
    Public Function BegincreateProjectFromObject(ByVal in0 As String, ByVal in1 As RemoteProject, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("createProjectFromObject", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndcreateProjectFromObject(ByVal asyncResult As System.IAsyncResult) As RemoteProject
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProject)
    End Function
    
    Public Overloads Sub createProjectFromObjectAsync(ByVal in0 As String, ByVal in1 As RemoteProject)
        Me.createProjectFromObjectAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub createProjectFromObjectAsync(ByVal in0 As String, ByVal in1 As RemoteProject, ByVal userState As Object)
        If (Me.createProjectFromObjectOperationCompleted Is Nothing) Then
            Me.createProjectFromObjectOperationCompleted = AddressOf Me.OncreateProjectFromObjectOperationCompleted
        End If
        Me.InvokeAsync("createProjectFromObject", New Object() {in0, in1}, Me.createProjectFromObjectOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateProjectFromObjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.createProjectFromObjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent createProjectFromObjectCompleted(Me, New createProjectFromObjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes a single string and reads a RemoteScheme array from the element
    ''' getSecuritySchemesReturn.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getSecuritySchemes(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getSecuritySchemesReturn")> RemoteScheme()
        Dim results() As Object = Me.Invoke("getSecuritySchemes", New Object() {in0})
        ' A missing array comes back as Nothing, the same as for saved filters.
        Return CType(results(0),RemoteScheme())
    End Function
    
    Public Function BegingetSecuritySchemes(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getSecuritySchemes", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetSecuritySchemes(ByVal asyncResult As System.IAsyncResult) As RemoteScheme()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteScheme())
    End Function
    
    Public Overloads Sub getSecuritySchemesAsync(ByVal in0 As String)
        Me.getSecuritySchemesAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getSecuritySchemesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getSecuritySchemesOperationCompleted Is Nothing) Then
            Me.getSecuritySchemesOperationCompleted = AddressOf Me.OngetSecuritySchemesOperationCompleted
        End If
        Me.InvokeAsync("getSecuritySchemes", New Object() {in0}, Me.getSecuritySchemesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetSecuritySchemesOperationCompleted(ByVal arg As Object)
        If (Not (Me.getSecuritySchemesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Forwards Results so the typed args can expose the schemes to handlers.
            RaiseEvent getSecuritySchemesCompleted(Me, New getSecuritySchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes two strings and a RemoteVersion, and returns the RemoteVersion that the deserializer
    ''' builds from addVersionReturn.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function addVersion(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion) As <System.Xml.Serialization.SoapElementAttribute("addVersionReturn")> RemoteVersion
        ' The three-element array must keep the order in0, in1, in2 to line up with the parameters
        ' by position.
        Dim results() As Object = Me.Invoke("addVersion", New Object() {in0, in1, in2})
        Return CType(results(0),RemoteVersion)
    End Function
    
    Public Function BeginaddVersion(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("addVersion", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Function EndaddVersion(ByVal asyncResult As System.IAsyncResult) As RemoteVersion
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteVersion)
    End Function
    
    Public Overloads Sub addVersionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion)
        Me.addVersionAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub addVersionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion, ByVal userState As Object)
        If (Me.addVersionOperationCompleted Is Nothing) Then
            Me.addVersionOperationCompleted = AddressOf Me.OnaddVersionOperationCompleted
        End If
        ' The userState passed here is what identifies this call in addVersionCompleted when
        ' several versions are added concurrently.
        Me.InvokeAsync("addVersion", New Object() {in0, in1, in2}, Me.addVersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddVersionOperationCompleted(ByVal arg As Object)
        If (Not (Me.addVersionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent addVersionCompleted(Me, New addVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes two strings and reads a RemoteIssue array from getIssuesFromFilterReturn. There is no
    ''' count limit in this form; the WithLimit variant below adds two integers.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssuesFromFilter(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssuesFromFilterReturn")> RemoteIssue()
        Dim results() As Object = Me.Invoke("getIssuesFromFilter", New Object() {in0, in1})
        ' If the reply has no array, the cast yields Nothing rather than an empty array.
        Return CType(results(0),RemoteIssue())
    End Function
    
    Public Function BegingetIssuesFromFilter(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssuesFromFilter", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetIssuesFromFilter(ByVal asyncResult As System.IAsyncResult) As RemoteIssue()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue())
    End Function
    
    Public Overloads Sub getIssuesFromFilterAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getIssuesFromFilterAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getIssuesFromFilterAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getIssuesFromFilterOperationCompleted Is Nothing) Then
            Me.getIssuesFromFilterOperationCompleted = AddressOf Me.OngetIssuesFromFilterOperationCompleted
        End If
        Me.InvokeAsync("getIssuesFromFilter", New Object() {in0, in1}, Me.getIssuesFromFilterOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssuesFromFilterOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssuesFromFilterCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssuesFromFilterCompleted(Me, New getIssuesFromFilterCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Extends getIssuesFromFilter with two Integer arguments, which are sent as part of the same
    ''' RPC argument list.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssuesFromFilterWithLimit(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer) As <System.Xml.Serialization.SoapElementAttribute("getIssuesFromFilterWithLimitReturn")> RemoteIssue()
        ' The integers are boxed into the Object array. For example, in2 = 0 and in3 = 50 give
        ' {in0, in1, 0, 50}, sent in that order.
        Dim results() As Object = Me.Invoke("getIssuesFromFilterWithLimit", New Object() {in0, in1, in2, in3})
        Return CType(results(0),RemoteIssue())
    End Function
    
    Public Function BegingetIssuesFromFilterWithLimit(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssuesFromFilterWithLimit", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    Public Function EndgetIssuesFromFilterWithLimit(ByVal asyncResult As System.IAsyncResult) As RemoteIssue()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue())
    End Function
    
    Public Overloads Sub getIssuesFromFilterWithLimitAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer)
        Me.getIssuesFromFilterWithLimitAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    Public Overloads Sub getIssuesFromFilterWithLimitAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer, ByVal userState As Object)
        If (Me.getIssuesFromFilterWithLimitOperationCompleted Is Nothing) Then
            Me.getIssuesFromFilterWithLimitOperationCompleted = AddressOf Me.OngetIssuesFromFilterWithLimitOperationCompleted
        End If
        ' The argument array must match the order of the blocking overload exactly, or the
        ' integers land in the wrong parameters.
        Me.InvokeAsync("getIssuesFromFilterWithLimit", New Object() {in0, in1, in2, in3}, Me.getIssuesFromFilterWithLimitOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssuesFromFilterWithLimitOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssuesFromFilterWithLimitCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            RaiseEvent getIssuesFromFilterWithLimitCompleted(Me, New getIssuesFromFilterWithLimitCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Uses the same four-argument layout as the filter variant, but a distinct operation name
    ''' routes it to a different server method.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssuesFromTextSearchWithLimit(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer) As <System.Xml.Serialization.SoapElementAttribute("getIssuesFromTextSearchWithLimitReturn")> RemoteIssue()
        ' For example, in2 = 10 and in3 = 25 give {in0, in1, 10, 25}. Swapping in2 and in3 here
        ' would swap them on the wire.
        Dim results() As Object = Me.Invoke("getIssuesFromTextSearchWithLimit", New Object() {in0, in1, in2, in3})
        Return CType(results(0),RemoteIssue())
    End Function
    
    Public Function BegingetIssuesFromTextSearchWithLimit(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssuesFromTextSearchWithLimit", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    Public Function EndgetIssuesFromTextSearchWithLimit(ByVal asyncResult As System.IAsyncResult) As RemoteIssue()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteIssue())
    End Function
    
    Public Overloads Sub getIssuesFromTextSearchWithLimitAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer)
        Me.getIssuesFromTextSearchWithLimitAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    Public Overloads Sub getIssuesFromTextSearchWithLimitAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As Integer, ByVal in3 As Integer, ByVal userState As Object)
        If (Me.getIssuesFromTextSearchWithLimitOperationCompleted Is Nothing) Then
            Me.getIssuesFromTextSearchWithLimitOperationCompleted = AddressOf Me.OngetIssuesFromTextSearchWithLimitOperationCompleted
        End If
        Me.InvokeAsync("getIssuesFromTextSearchWithLimit", New Object() {in0, in1, in2, in3}, Me.getIssuesFromTextSearchWithLimitOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssuesFromTextSearchWithLimitOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssuesFromTextSearchWithLimitCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Forwards Results so the typed args can expose the matching issues to handlers.
            RaiseEvent getIssuesFromTextSearchWithLimitCompleted(Me, New getIssuesFromTextSearchWithLimitCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes a single string and reads a RemoteProject array from the element
    ''' getProjectsNoSchemesReturn.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getProjectsNoSchemes(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getProjectsNoSchemesReturn")> RemoteProject()
        Dim results() As Object = Me.Invoke("getProjectsNoSchemes", New Object() {in0})
        ' An absent array becomes Nothing, so callers check for Nothing before iterating.
        Return CType(results(0),RemoteProject())
    End Function
    
    Public Function BegingetProjectsNoSchemes(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getProjectsNoSchemes", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetProjectsNoSchemes(ByVal asyncResult As System.IAsyncResult) As RemoteProject()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteProject())
    End Function
    
    Public Overloads Sub getProjectsNoSchemesAsync(ByVal in0 As String)
        Me.getProjectsNoSchemesAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getProjectsNoSchemesAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getProjectsNoSchemesOperationCompleted Is Nothing) Then
            Me.getProjectsNoSchemesOperationCompleted = AddressOf Me.OngetProjectsNoSchemesOperationCompleted
        End If
        ' Like every Async form in this class, this returns before the reply arrives. The outcome
        ' is delivered only through getProjectsNoSchemesCompleted.
        Me.InvokeAsync("getProjectsNoSchemes", New Object() {in0}, Me.getProjectsNoSchemesOperationCompleted, userState)
    End Sub
    
    Private Sub OngetProjectsNoSchemesOperationCompleted(ByVal arg As Object)
        If (Not (Me.getProjectsNoSchemesCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' If no handler is attached when the reply arrives, the projects are discarded. Attach
            ' the handler before calling getProjectsNoSchemesAsync.
            RaiseEvent getProjectsNoSchemesCompleted(Me, New getProjectsNoSchemesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
End Class
