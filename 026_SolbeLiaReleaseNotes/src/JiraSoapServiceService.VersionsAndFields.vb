' Client calls to a SOAP service for versions, custom and editable fields, comments, favourite
' filters, issue updates, issue types, group membership and security levels, each offered in up to
' three calling styles built on SoapHttpClientProtocol. The blocking style packs the arguments
' into an object array, calls Invoke by operation name and casts element 0 of the reply. The
' Begin/End pair splits that same exchange across BeginInvoke and EndInvoke. The Async overloads
' go through InvokeAsync with a cached per-operation callback that turns InvokeCompletedEventArgs
' into a typed Completed event. Option Strict Off permits late binding and implicit narrowing,
' although every conversion here is written out with CType.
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
    ''' Starts getVersions without blocking. in0 and in1 go into the array in that order because the
    ''' server matches them to message parts by position. The IAsyncResult returned must later be
    ''' handed to EndgetVersions on this same instance, and asyncState comes back through its
    ''' AsyncState property.
    ''' </summary>
    Public Function BegingetVersions(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getVersions", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetVersions(ByVal asyncResult As System.IAsyncResult) As RemoteVersion()
        ' EndInvoke waits if the reply has not arrived yet, and it throws any transport error or
        ' SOAP fault here, not in the Begin call, so callers must wrap the End call rather than
        ' the Begin.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Element 0 of the results holds the deserialized return value. CType throws
        ' InvalidCastException if it holds some other type, and it gives Nothing if the reply
        ' carried no array.
        Return CType(results(0),RemoteVersion())
    End Function
    
    Public Overloads Sub getVersionsAsync(ByVal in0 As String, ByVal in1 As String)
        ' Passes Nothing as userState, so the completion event reports a UserState of Nothing and
        ' cannot tell apart several getVersions calls that are in flight at once.
        Me.getVersionsAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getVersionsAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' The completion delegate is built on first use and kept in a field, so every later
        ' getVersionsAsync call on this instance reuses the same delegate instead of allocating a
        ' new one.
        If (Me.getVersionsOperationCompleted Is Nothing) Then
            Me.getVersionsOperationCompleted = AddressOf Me.OngetVersionsOperationCompleted
        End If
        ' Returns at once. InvokeAsync captures the current synchronization context, so the
        ' handler below runs there, for example on the UI thread of a forms application. userState
        ' comes back in the event and is the key that CancelAsync uses to pick out this call.
        Me.InvokeAsync("getVersions", New Object() {in0, in1}, Me.getVersionsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetVersionsOperationCompleted(ByVal arg As Object)
        ' getVersionsCompletedEvent is the backing field the language creates for the
        ' getVersionsCompleted event. With no subscriber the reply, including any error, is
        ' discarded without notice.
        If (Not (Me.getVersionsCompletedEvent) Is Nothing) Then
            ' InvokeAsync hands its completion data over as Object, so it is cast back to reach
            ' Results, Error, Cancelled and UserState.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The whole Results array is forwarded and the typed args class reads the value out of
            ' it. A failure or cancellation is reported through Error and Cancelled rather than
            ' thrown, so subscribers must check those before reading the result.
            RaiseEvent getVersionsCompleted(Me, New getVersionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' The empty action sends an empty SOAPAction header, and RPC style wraps the call in an
    ''' element named after the operation. The request and the response are qualified by different
    ''' namespaces, so the reply must use the response namespace or it will not deserialize. The
    ''' return attribute names the reply element getCustomFieldsReturn.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getCustomFields(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getCustomFieldsReturn")> RemoteField()
        ' Invoke finds the proxy method whose name equals this string and reads the message shape
        ' from its attributes, so renaming the method without changing the string breaks the call
        ' at run time, not at compile time.
        Dim results() As Object = Me.Invoke("getCustomFields", New Object() {in0})
        ' A server reply with no fields gives an empty array, which callers must treat differently
        ' from Nothing when the reply omits the array.
        Return CType(results(0),RemoteField())
    End Function
    
    ''' <summary>
    ''' Takes only one service argument, so the array has a single element. The callback and
    ''' asyncState are passed through to BeginInvoke unchanged.
    ''' </summary>
    Public Function BegingetCustomFields(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getCustomFields", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetCustomFields(ByVal asyncResult As System.IAsyncResult) As RemoteField()
        ' Must be called exactly once for each BegingetCustomFields result. Skipping it loses any
        ' fault the server sent.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteField())
    End Function
    
    Public Overloads Sub getCustomFieldsAsync(ByVal in0 As String)
        ' Shortcut overload that leaves userState as Nothing, so only one unnamed call can be told
        ' apart at a time.
        Me.getCustomFieldsAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getCustomFieldsAsync(ByVal in0 As String, ByVal userState As Object)
        ' This lazily filled delegate field belongs to getCustomFields alone, so each operation
        ' keeps its own handler and their events never mix.
        If (Me.getCustomFieldsOperationCompleted Is Nothing) Then
            Me.getCustomFieldsOperationCompleted = AddressOf Me.OngetCustomFieldsOperationCompleted
        End If
        Me.InvokeAsync("getCustomFields", New Object() {in0}, Me.getCustomFieldsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetCustomFieldsOperationCompleted(ByVal arg As Object)
        ' The subscriber check and the raise both go through the event's backing field.
        If (Not (Me.getCustomFieldsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The event is raised with this proxy as the sender, so one handler attached to
            ' several proxies can tell them apart.
            RaiseEvent getCustomFieldsCompleted(Me, New getCustomFieldsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same RPC encoding and namespace pair as the other operations. The two string parameters are
    ''' sent under the element names in0 and in1, which the serializer takes from the declarations
    ''' below, so renaming them changes the message on the wire.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getComments(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getCommentsReturn")> RemoteComment()
        ' Argument order in the array must follow the parameter order the server expects; swapping
        ' in0 and in1 sends each value under the other's position.
        Dim results() As Object = Me.Invoke("getComments", New Object() {in0, in1})
        Return CType(results(0),RemoteComment())
    End Function
    
    Public Function BegingetComments(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Uses the same operation name as the blocking call, so both styles share one set of
        ' message metadata.
        Return Me.BeginInvoke("getComments", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetComments(ByVal asyncResult As System.IAsyncResult) As RemoteComment()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same cast as the blocking getComments, so a mismatch surfaces as InvalidCastException at
        ' End time.
        Return CType(results(0),RemoteComment())
    End Function
    
    Public Overloads Sub getCommentsAsync(ByVal in0 As String, ByVal in1 As String)
        ' Forwards both strings unchanged and adds a userState of Nothing.
        Me.getCommentsAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getCommentsAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        ' Lazy cache of the getComments completion delegate, shared by every async call made on
        ' this instance.
        If (Me.getCommentsOperationCompleted Is Nothing) Then
            Me.getCommentsOperationCompleted = AddressOf Me.OngetCommentsOperationCompleted
        End If
        Me.InvokeAsync("getComments", New Object() {in0, in1}, Me.getCommentsOperationCompleted, userState)
    End Sub
    
    Private Sub OngetCommentsOperationCompleted(ByVal arg As Object)
        ' No subscriber means the completed reply is dropped.
        If (Not (Me.getCommentsCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are copied across so that
            ' getCommentsCompletedEventArgs can expose the comment array.
            RaiseEvent getCommentsCompleted(Me, New getCommentsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Favourite filters take only in0, so the RPC request carries a single part.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getFavouriteFilters(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getFavouriteFiltersReturn")> RemoteFilter()
        ' Blocks the calling thread for the whole HTTP round trip, up to the Timeout set on the
        ' proxy.
        Dim results() As Object = Me.Invoke("getFavouriteFilters", New Object() {in0})
        ' The reply's first element is the filter array; a reply with nothing in it gives Nothing.
        Return CType(results(0),RemoteFilter())
    End Function
    
    Public Function BegingetFavouriteFilters(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The one-element array mirrors the blocking call exactly.
        Return Me.BeginInvoke("getFavouriteFilters", New Object() {in0}, callback, asyncState)
    End Function
    
    Public Function EndgetFavouriteFilters(ByVal asyncResult As System.IAsyncResult) As RemoteFilter()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Faults thrown by the server come out here as exceptions.
        Return CType(results(0),RemoteFilter())
    End Function
    
    Public Overloads Sub getFavouriteFiltersAsync(ByVal in0 As String)
        Me.getFavouriteFiltersAsync(in0, Nothing)
    End Sub
    
    Public Overloads Sub getFavouriteFiltersAsync(ByVal in0 As String, ByVal userState As Object)
        If (Me.getFavouriteFiltersOperationCompleted Is Nothing) Then
            ' Delegate built once, then reused by later getFavouriteFiltersAsync calls.
            Me.getFavouriteFiltersOperationCompleted = AddressOf Me.OngetFavouriteFiltersOperationCompleted
        End If
        Me.InvokeAsync("getFavouriteFilters", New Object() {in0}, Me.getFavouriteFiltersOperationCompleted, userState)
    End Sub
    
    Private Sub OngetFavouriteFiltersOperationCompleted(ByVal arg As Object)
        If (Not (Me.getFavouriteFiltersCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Wraps the raw completion data in the filter-specific args type.
            RaiseEvent getFavouriteFiltersCompleted(Me, New getFavouriteFiltersCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' releaseVersion has no return value, so no return element name is declared. The RemoteVersion
    ''' in in2 is serialized with SOAP encoding alongside the two strings.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub releaseVersion(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion)
        ' The object array Invoke returns is ignored because the operation sends nothing back.
        ' Success is shown only by the absence of an exception.
        Me.Invoke("releaseVersion", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BeginreleaseVersion(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Three arguments, the object last, in the order the server expects.
        Return Me.BeginInvoke("releaseVersion", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EndreleaseVersion(ByVal asyncResult As System.IAsyncResult)
        ' EndInvoke is still needed even though nothing is returned: it ends the call and is where
        ' a fault from the server is thrown.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub releaseVersionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion)
        Me.releaseVersionAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub releaseVersionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteVersion, ByVal userState As Object)
        If (Me.releaseVersionOperationCompleted Is Nothing) Then
            ' Own cached delegate for releaseVersion, separate from those of the other operations.
            Me.releaseVersionOperationCompleted = AddressOf Me.OnreleaseVersionOperationCompleted
        End If
        Me.InvokeAsync("releaseVersion", New Object() {in0, in1, in2}, Me.releaseVersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnreleaseVersionOperationCompleted(ByVal arg As Object)
        If (Not (Me.releaseVersionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' A call with no return value raises a plain AsyncCompletedEventArgs, which carries no
            ' Results, so subscribers learn only about success, error or cancellation.
            RaiseEvent releaseVersionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Takes three strings and a Boolean. The Boolean is boxed into the argument array and sent as
    ''' a SOAP boolean.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub archiveVersion(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As Boolean)
        ' The four values are passed in declared order, with in3 last, matching the server's parts
        ' by position.
        Me.Invoke("archiveVersion", New Object() {in0, in1, in2, in3})
    End Sub
    
    Public Function BeginarchiveVersion(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Same four arguments as the blocking archiveVersion, with the callback and state added
        ' after them.
        Return Me.BeginInvoke("archiveVersion", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function
    
    Public Sub EndarchiveVersion(ByVal asyncResult As System.IAsyncResult)
        ' Call once for each BeginarchiveVersion to observe any fault and finish the call.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub archiveVersionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As Boolean)
        ' userState stays Nothing in this shortcut.
        Me.archiveVersionAsync(in0, in1, in2, in3, Nothing)
    End Sub
    
    Public Overloads Sub archiveVersionAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As Boolean, ByVal userState As Object)
        If (Me.archiveVersionOperationCompleted Is Nothing) Then
            ' Each operation keeps its own delegate field, so archive completions cannot reach the
            ' release handler.
            Me.archiveVersionOperationCompleted = AddressOf Me.OnarchiveVersionOperationCompleted
        End If
        Me.InvokeAsync("archiveVersion", New Object() {in0, in1, in2, in3}, Me.archiveVersionOperationCompleted, userState)
    End Sub
    
    Private Sub OnarchiveVersionOperationCompleted(ByVal arg As Object)
        If (Not (Me.archiveVersionCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Like releaseVersion, this reports only error, cancellation and user state, because
            ' nothing is returned.
            RaiseEvent archiveVersionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Unlike the list operations, updateIssue returns a single RemoteIssue, named
    ''' updateIssueReturn in the reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function updateIssue(ByVal in0 As String, ByVal in1 As String, ByVal in2() As RemoteFieldValue) As <System.Xml.Serialization.SoapElementAttribute("updateIssueReturn")> RemoteIssue
        ' in2 is a whole array of field values but takes one slot in the argument array, so it is
        ' sent as one SOAP array parameter rather than as separate arguments.
        Dim results() As Object = Me.Invoke("updateIssue", New Object() {in0, in1, in2})
        ' The cast is to a single RemoteIssue, not an array; a reply of a different shape throws
        ' InvalidCastException.
        Return CType(results(0),RemoteIssue)
    End Function
    
    Public Function BeginupdateIssue(ByVal in0 As String, ByVal in1 As String, ByVal in2() As RemoteFieldValue, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' The field-value array is again passed as one element.
        Return Me.BeginInvoke("updateIssue", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Function EndupdateIssue(ByVal asyncResult As System.IAsyncResult) As RemoteIssue
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Mirrors the blocking updateIssue cast.
        Return CType(results(0),RemoteIssue)
    End Function
    
    Public Overloads Sub updateIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2() As RemoteFieldValue)
        Me.updateIssueAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub updateIssueAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2() As RemoteFieldValue, ByVal userState As Object)
        If (Me.updateIssueOperationCompleted Is Nothing) Then
            ' Cached completion delegate for updateIssue.
            Me.updateIssueOperationCompleted = AddressOf Me.OnupdateIssueOperationCompleted
        End If
        Me.InvokeAsync("updateIssue", New Object() {in0, in1, in2}, Me.updateIssueOperationCompleted, userState)
    End Sub
    
    Private Sub OnupdateIssueOperationCompleted(ByVal arg As Object)
        If (Not (Me.updateIssueCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' updateIssueCompletedEventArgs receives the raw Results so that it can expose the
            ' returned issue.
            RaiseEvent updateIssueCompleted(Me, New updateIssueCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Returns a field array like getCustomFields but takes two string parameters, so its message
    ''' shape is different.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getFieldsForEdit(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getFieldsForEditReturn")> RemoteField()
        ' The operation name string must equal this method's name for Invoke to find its metadata.
        Dim results() As Object = Me.Invoke("getFieldsForEdit", New Object() {in0, in1})
        Return CType(results(0),RemoteField())
    End Function
    
    Public Function BegingetFieldsForEdit(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Argument order matches the blocking getFieldsForEdit.
        Return Me.BeginInvoke("getFieldsForEdit", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetFieldsForEdit(ByVal asyncResult As System.IAsyncResult) As RemoteField()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' The reply is cast to a field array.
        Return CType(results(0),RemoteField())
    End Function
    
    Public Overloads Sub getFieldsForEditAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getFieldsForEditAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getFieldsForEditAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getFieldsForEditOperationCompleted Is Nothing) Then
            ' Delegate created on the first async getFieldsForEdit call.
            Me.getFieldsForEditOperationCompleted = AddressOf Me.OngetFieldsForEditOperationCompleted
        End If
        Me.InvokeAsync("getFieldsForEdit", New Object() {in0, in1}, Me.getFieldsForEditOperationCompleted, userState)
    End Sub
    
    Private Sub OngetFieldsForEditOperationCompleted(ByVal arg As Object)
        If (Not (Me.getFieldsForEditCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Raises getFieldsForEditCompleted only when a subscriber is attached.
            RaiseEvent getFieldsForEditCompleted(Me, New getFieldsForEditCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Returns an issue type array; the sub-task variant below shares the return type but is a
    ''' separate operation.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getIssueTypesForProject(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getIssueTypesForProjectReturn")> RemoteIssueType()
        ' Two string arguments, packed in declared order.
        Dim results() As Object = Me.Invoke("getIssueTypesForProject", New Object() {in0, in1})
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Function BegingetIssueTypesForProject(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getIssueTypesForProject", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetIssueTypesForProject(ByVal asyncResult As System.IAsyncResult) As RemoteIssueType()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same cast as the blocking form.
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Overloads Sub getIssueTypesForProjectAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getIssueTypesForProjectAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getIssueTypesForProjectAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getIssueTypesForProjectOperationCompleted Is Nothing) Then
            ' Lazily stored delegate for this operation.
            Me.getIssueTypesForProjectOperationCompleted = AddressOf Me.OngetIssueTypesForProjectOperationCompleted
        End If
        Me.InvokeAsync("getIssueTypesForProject", New Object() {in0, in1}, Me.getIssueTypesForProjectOperationCompleted, userState)
    End Sub
    
    Private Sub OngetIssueTypesForProjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.getIssueTypesForProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Forwards the completion data to the typed issue-types event.
            RaiseEvent getIssueTypesForProjectCompleted(Me, New getIssueTypesForProjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same parameter and return shape as getIssueTypesForProject; only the operation name and the
    ''' reply element name differ.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getSubTaskIssueTypesForProject(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getSubTaskIssueTypesForProjectReturn")> RemoteIssueType()
        ' Confusing this string with getIssueTypesForProject would silently call the other
        ' operation, because both have the same signature.
        Dim results() As Object = Me.Invoke("getSubTaskIssueTypesForProject", New Object() {in0, in1})
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Function BegingetSubTaskIssueTypesForProject(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("getSubTaskIssueTypesForProject", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    Public Function EndgetSubTaskIssueTypesForProject(ByVal asyncResult As System.IAsyncResult) As RemoteIssueType()
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Cast to the issue type array.
        Return CType(results(0),RemoteIssueType())
    End Function
    
    Public Overloads Sub getSubTaskIssueTypesForProjectAsync(ByVal in0 As String, ByVal in1 As String)
        Me.getSubTaskIssueTypesForProjectAsync(in0, in1, Nothing)
    End Sub
    
    Public Overloads Sub getSubTaskIssueTypesForProjectAsync(ByVal in0 As String, ByVal in1 As String, ByVal userState As Object)
        If (Me.getSubTaskIssueTypesForProjectOperationCompleted Is Nothing) Then
            ' Separate delegate field, so the sub-task results raise only their own event.
            Me.getSubTaskIssueTypesForProjectOperationCompleted = AddressOf Me.OngetSubTaskIssueTypesForProjectOperationCompleted
        End If
        Me.InvokeAsync("getSubTaskIssueTypesForProject", New Object() {in0, in1}, Me.getSubTaskIssueTypesForProjectOperationCompleted, userState)
    End Sub
    
    Private Sub OngetSubTaskIssueTypesForProjectOperationCompleted(ByVal arg As Object)
        If (Not (Me.getSubTaskIssueTypesForProjectCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Raises the sub-task specific event with the issue type results.
            RaiseEvent getSubTaskIssueTypesForProjectCompleted(Me, New getSubTaskIssueTypesForProjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Sends a RemoteGroup and a RemoteUser as encoded objects after the string, and returns
    ''' nothing.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub addUserToGroup(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser)
        ' The return value is ignored because there is none; an exception is the only sign of
        ' failure.
        Me.Invoke("addUserToGroup", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BeginaddUserToGroup(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("addUserToGroup", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EndaddUserToGroup(ByVal asyncResult As System.IAsyncResult)
        ' Ends the call and throws any fault.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub addUserToGroupAsync(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser)
        Me.addUserToGroupAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub addUserToGroupAsync(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser, ByVal userState As Object)
        If (Me.addUserToGroupOperationCompleted Is Nothing) Then
            ' Own cached delegate for addUserToGroup.
            Me.addUserToGroupOperationCompleted = AddressOf Me.OnaddUserToGroupOperationCompleted
        End If
        Me.InvokeAsync("addUserToGroup", New Object() {in0, in1, in2}, Me.addUserToGroupOperationCompleted, userState)
    End Sub
    
    Private Sub OnaddUserToGroupOperationCompleted(ByVal arg As Object)
        If (Not (Me.addUserToGroupCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' No Results are passed, only error, cancellation and user state.
            RaiseEvent addUserToGroupCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Same parameter shape as addUserToGroup but a different operation on the server.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Sub removeUserFromGroup(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser)
        ' The operation name is the only thing that separates this call from addUserToGroup.
        Me.Invoke("removeUserFromGroup", New Object() {in0, in1, in2})
    End Sub
    
    Public Function BeginremoveUserFromGroup(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        Return Me.BeginInvoke("removeUserFromGroup", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    Public Sub EndremoveUserFromGroup(ByVal asyncResult As System.IAsyncResult)
        ' Call once for each Begin to collect faults.
        Me.EndInvoke(asyncResult)
    End Sub
    
    Public Overloads Sub removeUserFromGroupAsync(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser)
        Me.removeUserFromGroupAsync(in0, in1, in2, Nothing)
    End Sub
    
    Public Overloads Sub removeUserFromGroupAsync(ByVal in0 As String, ByVal in1 As RemoteGroup, ByVal in2 As RemoteUser, ByVal userState As Object)
        If (Me.removeUserFromGroupOperationCompleted Is Nothing) Then
            ' Separate lazily built delegate, so add and remove completions reach different
            ' events.
            Me.removeUserFromGroupOperationCompleted = AddressOf Me.OnremoveUserFromGroupOperationCompleted
        End If
        Me.InvokeAsync("removeUserFromGroup", New Object() {in0, in1, in2}, Me.removeUserFromGroupOperationCompleted, userState)
    End Sub
    
    Private Sub OnremoveUserFromGroupOperationCompleted(ByVal arg As Object)
        If (Not (Me.removeUserFromGroupCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Reports completion without a result payload.
            RaiseEvent removeUserFromGroupCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    ''' <summary>
    ''' Returns one RemoteSecurityLevel, named getSecurityLevelReturn in the reply.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://soapserver.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getSecurityLevel(ByVal in0 As String, ByVal in1 As String) As <System.Xml.Serialization.SoapElementAttribute("getSecurityLevelReturn")> RemoteSecurityLevel
        ' Two string arguments, sent in declared order.
        Dim results() As Object = Me.Invoke("getSecurityLevel", New Object() {in0, in1})
        ' A reply holding any other type makes CType throw.
        Return CType(results(0),RemoteSecurityLevel)
    End Function
    
    Public Function BegingetSecurityLevel(ByVal in0 As String, ByVal in1 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts getSecurityLevel without blocking. Its result has to be collected with the
        ' matching End call on this same instance.
        Return Me.BeginInvoke("getSecurityLevel", New Object() {in0, in1}, callback, asyncState)
    End Function
    
End Class
