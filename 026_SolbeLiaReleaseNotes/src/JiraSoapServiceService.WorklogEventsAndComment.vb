' Client proxy for a remote SOAP RPC service, built on SoapHttpClientProtocol, which handles
' transport and XML serialization. Each operation is offered in three calling styles: a blocking
' call through Invoke, a Begin/End pair built on IAsyncResult, and an event-based Async call whose
' completion handler raises a matching Completed event. Every style packs the arguments into an
' object array in parameter order and reads the result from element 0 of the response array. The
' completion-callback delegate for each operation is stored in a field, created on first use and
' reused afterwards. The Completed events declared first are the notification points for the
' event-based calls.
Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    '''<remarks/>
    Public Event deleteIssueCompleted As deleteIssueCompletedEventHandler
    
    '''<remarks/>
    Public Event hasPermissionToEditCommentCompleted As hasPermissionToEditCommentCompletedEventHandler
    
    '''<remarks/>
    Public Event editCommentCompleted As editCommentCompletedEventHandler
    
    '''<remarks/>
    Public Event getFieldsForActionCompleted As getFieldsForActionCompletedEventHandler
    
    '''<remarks/>
    Public Event progressWorkflowActionCompleted As progressWorkflowActionCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssueByIdCompleted As getIssueByIdCompletedEventHandler
    
    '''<remarks/>
    Public Event addWorklogWithNewRemainingEstimateCompleted As addWorklogWithNewRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event addWorklogAndAutoAdjustRemainingEstimateCompleted As addWorklogAndAutoAdjustRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event addWorklogAndRetainRemainingEstimateCompleted As addWorklogAndRetainRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event deleteWorklogWithNewRemainingEstimateCompleted As deleteWorklogWithNewRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event deleteWorklogAndAutoAdjustRemainingEstimateCompleted As deleteWorklogAndAutoAdjustRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event deleteWorklogAndRetainRemainingEstimateCompleted As deleteWorklogAndRetainRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event updateWorklogWithNewRemainingEstimateCompleted As updateWorklogWithNewRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event updateWorklogAndAutoAdjustRemainingEstimateCompleted As updateWorklogAndAutoAdjustRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event updateWorklogAndRetainRemainingEstimateCompleted As updateWorklogAndRetainRemainingEstimateCompletedEventHandler
    
    '''<remarks/>
    Public Event getWorklogsCompleted As getWorklogsCompletedEventHandler
    
    '''<remarks/>
    Public Event hasPermissionToCreateWorklogCompleted As hasPermissionToCreateWorklogCompletedEventHandler
    
    '''<remarks/>
    Public Event hasPermissionToDeleteWorklogCompleted As hasPermissionToDeleteWorklogCompletedEventHandler
    
    '''<remarks/>
    Public Event hasPermissionToUpdateWorklogCompleted As hasPermissionToUpdateWorklogCompletedEventHandler
    
    '''<remarks/>
    Public Event getResolutionDateByKeyCompleted As getResolutionDateByKeyCompletedEventHandler
    
    '''<remarks/>
    Public Event getResolutionDateByIdCompleted As getResolutionDateByIdCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssueCountForFilterCompleted As getIssueCountForFilterCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssuesFromTextSearchCompleted As getIssuesFromTextSearchCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssuesFromTextSearchWithProjectCompleted As getIssuesFromTextSearchWithProjectCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssuesFromJqlSearchCompleted As getIssuesFromJqlSearchCompletedEventHandler
    
    '''<remarks/>
    Public Event deleteUserCompleted As deleteUserCompletedEventHandler
    
    '''<remarks/>
    Public Event updateGroupCompleted As updateGroupCompletedEventHandler
    
    '''<remarks/>
    Public Event deleteGroupCompleted As deleteGroupCompletedEventHandler
    
    '''<remarks/>
    Public Event refreshCustomFieldsCompleted As refreshCustomFieldsCompletedEventHandler
    
    '''<remarks/>
    Public Event getSavedFiltersCompleted As getSavedFiltersCompletedEventHandler
    
    '''<remarks/>
    Public Event addBase64EncodedAttachmentsToIssueCompleted As addBase64EncodedAttachmentsToIssueCompletedEventHandler
    
    '''<remarks/>
    Public Event createProjectFromObjectCompleted As createProjectFromObjectCompletedEventHandler
    
    '''<remarks/>
    Public Event getSecuritySchemesCompleted As getSecuritySchemesCompletedEventHandler
    
    '''<remarks/>
    Public Event addVersionCompleted As addVersionCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssuesFromFilterCompleted As getIssuesFromFilterCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssuesFromFilterWithLimitCompleted As getIssuesFromFilterWithLimitCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssuesFromTextSearchWithLimitCompleted As getIssuesFromTextSearchWithLimitCompletedEventHandler
    
    '''<remarks/>
    Public Event getProjectsNoSchemesCompleted As getProjectsNoSchemesCompletedEventHandler
    
    '''<remarks/>
    Public Event setNewProjectAvatarCompleted As setNewProjectAvatarCompletedEventHandler
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getComment(ByVal in0 As String, ByVal in1 As Long) As <System.Xml.Serialization.SoapElementAttribute("getCommentReturn")> RemoteComment
        ' Invoke sends the array as SOAP RPC parameters in array order, so in0 and in1 must stay
        ' in the operation's declared order; the call blocks until the reply arrives and throws on
        ' a SOAP fault or transport failure.
        Dim results() As Object = Me.Invoke("getComment", New Object() {in0, in1})
        ' The reply's values come back as an object array with the return value first; CType
        ' throws InvalidCastException on a value of another type, while a Nothing element is
        ' returned as Nothing.
        Return CType(results(0),RemoteComment)
    End Function
    
    '''<remarks/>
    Public Function BegingetComment(ByVal in0 As String, ByVal in1 As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts the same request without blocking; the callback runs when the call finishes, and
        ' asyncState is exposed through the returned IAsyncResult, which must later be passed to
        ' EndgetComment.
        Return Me.BeginInvoke("getComment", New Object() {in0, in1}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndgetComment(ByVal asyncResult As System.IAsyncResult) As RemoteComment
        ' EndInvoke waits if the call is still running and rethrows any error the call raised;
        ' asyncResult has to come from BegingetComment on this same instance.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        ' Same unpacking as the blocking form: element 0, cast to RemoteComment.
        Return CType(results(0),RemoteComment)
    End Function
    
    '''<remarks/>
    Public Overloads Sub getCommentAsync(ByVal in0 As String, ByVal in1 As Long)
        ' Delegates with a Nothing userState, so completion handlers cannot use UserState to tell
        ' overlapping calls apart.
        Me.getCommentAsync(in0, in1, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub getCommentAsync(ByVal in0 As String, ByVal in1 As Long, ByVal userState As Object)
        ' The completion delegate is built on the first async call only and reused by every later
        ' one.
        If (Me.getCommentOperationCompleted Is Nothing) Then
            Me.getCommentOperationCompleted = AddressOf Me.OngetCommentOperationCompleted
        End If
        ' InvokeAsync runs the request in the background and invokes the stored delegate on
        ' completion, passing userState through to the event arguments.
        Me.InvokeAsync("getComment", New Object() {in0, in1}, Me.getCommentOperationCompleted, userState)
    End Sub
    
    ''' <summary>
    ''' Receives the completion data typed as Object; it is always InvokeCompletedEventArgs, cast
    ''' below.
    ''' </summary>
    Private Sub OngetCommentOperationCompleted(ByVal arg As Object)
        ' The event's backing delegate is Nothing while no handler is attached; in that case the
        ' result, including any error, is silently dropped.
        If (Not (Me.getCommentCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Results, Error, Cancelled and UserState are forwarded unchanged; handlers should
            ' look at Error and Cancelled before using the result.
            RaiseEvent getCommentCompleted(Me, New getCommentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function createGroup(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteUser) As <System.Xml.Serialization.SoapElementAttribute("createGroupReturn")> RemoteGroup
        ' Three arguments go out in the order in0, in1, in2; the RemoteUser object is serialized
        ' as a SOAP-encoded structure along with the two strings.
        Dim results() As Object = Me.Invoke("createGroup", New Object() {in0, in1, in2})
        ' The first response value is cast to RemoteGroup; a value of another type throws
        ' InvalidCastException.
        Return CType(results(0),RemoteGroup)
    End Function
    
    '''<remarks/>
    Public Function BegincreateGroup(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteUser, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Non-blocking start of createGroup; pair the returned IAsyncResult with EndcreateGroup.
        Return Me.BeginInvoke("createGroup", New Object() {in0, in1, in2}, callback, asyncState)
    End Function
    
    '''<remarks/>
    Public Function EndcreateGroup(ByVal asyncResult As System.IAsyncResult) As RemoteGroup
        ' Blocks until completion if needed and rethrows any error from the call.
        Dim results() As Object = Me.EndInvoke(asyncResult)
        Return CType(results(0),RemoteGroup)
    End Function
    
    '''<remarks/>
    Public Overloads Sub createGroupAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteUser)
        ' Forwards with a Nothing userState to the overload that does the work.
        Me.createGroupAsync(in0, in1, in2, Nothing)
    End Sub
    
    '''<remarks/>
    Public Overloads Sub createGroupAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As RemoteUser, ByVal userState As Object)
        ' Lazy creation of the shared completion delegate, as for getComment.
        If (Me.createGroupOperationCompleted Is Nothing) Then
            Me.createGroupOperationCompleted = AddressOf Me.OncreateGroupOperationCompleted
        End If
        ' The argument array must keep the same order as in the synchronous createGroup so the
        ' server receives matching parameters.
        Me.InvokeAsync("createGroup", New Object() {in0, in1, in2}, Me.createGroupOperationCompleted, userState)
    End Sub
    
    Private Sub OncreateGroupOperationCompleted(ByVal arg As Object)
        ' Skips raising when no handler is subscribed to createGroupCompleted.
        If (Not (Me.createGroupCompletedEvent) Is Nothing) Then
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' Wraps the completion data in createGroupCompletedEventArgs so handlers receive the
            ' group result together with error, cancellation and user state.
            RaiseEvent createGroupCompleted(Me, New createGroupCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub
    
    '''<remarks/>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://jira.example:8080/rpc/soap/jirasoapservice-v2")>  _
    Public Function getServerInfo(ByVal in0 As String) As <System.Xml.Serialization.SoapElementAttribute("getServerInfoReturn")> RemoteServerInfo
        ' A one-element array still carries the single argument, since Invoke always takes
        ' parameters as an array.
        Dim results() As Object = Me.Invoke("getServerInfo", New Object() {in0})
        ' Element 0 of the reply is cast to RemoteServerInfo; a value of another type throws
        ' InvalidCastException.
        Return CType(results(0),RemoteServerInfo)
    End Function
    
    '''<remarks/>
    Public Function BegingetServerInfo(ByVal in0 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Starts getServerInfo without blocking; the result is obtained by passing the returned
        ' IAsyncResult to EndInvoke.
        Return Me.BeginInvoke("getServerInfo", New Object() {in0}, callback, asyncState)
    End Function
    
End Class
