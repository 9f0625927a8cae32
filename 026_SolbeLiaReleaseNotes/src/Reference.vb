' Defines a SOAP client for one remote RPC operation together with the data classes that the XML
' serializer maps to and from the service's SOAP-encoded bean types. The client class offers the
' same call in three shapes: blocking, a Begin/End pair, and event-based. The event-based form
' completes through OnsetNewProjectAvatarOperationCompleted, which raises
' setNewProjectAvatarCompleted. All three shapes pack the four strings in the same order into one
' Object array under one operation name, so their parameter positions must stay in step. The bean
' classes are property bags over private fields, and SoapInclude attributes tell the serializer
' about their inheritance so that a member typed as a base can carry a derived instance.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' Holds the completion delegate for the event-based call. It is created on first use by
    ''' setNewProjectAvatarAsync and then reused, so every later async call passes the same delegate
    ''' instance instead of allocating a new one.
    ''' </summary>
    Private setNewProjectAvatarOperationCompleted As System.Threading.SendOrPostCallback

    ''' <summary>
    ''' RPC style means the arguments are wrapped in an element named after the operation and
    ''' SOAP-encoded. The empty first argument sends an empty SOAPAction header. The request and
    ''' response are read in the two namespaces given here, so changing either breaks matching with
    ''' the service's messages.
    ''' </summary>
    <System.Web.Services.Protocols.SoapRpcMethodAttribute("", RequestNamespace:="http://soap.rpc.jira.atlassian.com", ResponseNamespace:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2")> _
    Public Sub setNewProjectAvatar(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String)
        ' Invoke serializes the array elements positionally against this method's parameters and
        ' blocks until the response arrives. A SOAP fault from the service surfaces as a
        ' SoapException here. The call returns no value, so the result array from Invoke is
        ' discarded.
        Me.Invoke("setNewProjectAvatar", New Object() {in0, in1, in2, in3})
    End Sub

    ''' <summary>
    ''' Starts the same call without blocking. The caller must later pass the returned IAsyncResult
    ''' to EndsetNewProjectAvatar to finish it and observe any failure.
    ''' </summary>
    Public Function BeginsetNewProjectAvatar(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
        ' Returns at once; the callback, if given, runs on a worker thread when the response or an
        ' error arrives, with asyncState available through the result.
        Return Me.BeginInvoke("setNewProjectAvatar", New Object() {in0, in1, in2, in3}, callback, asyncState)
    End Function

    Public Sub EndsetNewProjectAvatar(ByVal asyncResult As System.IAsyncResult)
        ' EndInvoke waits if the call has not finished yet and rethrows any exception the call
        ' raised, such as a SoapException for a fault. Skipping it hides failures of a Begin call.
        Me.EndInvoke(asyncResult)
    End Sub

    ''' <summary>
    ''' Convenience overload for callers who do not need to tell concurrent calls apart.
    ''' </summary>
    Public Overloads Sub setNewProjectAvatarAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String)
        ' Forwards with Nothing as userState, so the completion event reports UserState as Nothing
        ' for calls started through this overload.
        Me.setNewProjectAvatarAsync(in0, in1, in2, in3, Nothing)
    End Sub

    ''' <summary>
    ''' Event-based form: returns immediately and reports the outcome through
    ''' setNewProjectAvatarCompleted. The userState given here is echoed in the event arguments and
    ''' is the key CancelAsync matches on.
    ''' </summary>
    Public Overloads Sub setNewProjectAvatarAsync(ByVal in0 As String, ByVal in1 As String, ByVal in2 As String, ByVal in3 As String, ByVal userState As Object)
        ' Lazy creation keeps one delegate for the life of the proxy. Concurrent calls share it
        ' and are told apart only by their userState.
        If (Me.setNewProjectAvatarOperationCompleted Is Nothing) Then
            Me.setNewProjectAvatarOperationCompleted = AddressOf Me.OnsetNewProjectAvatarOperationCompleted
        End If
        ' InvokeAsync captures the caller's synchronization context, so the completion delegate is
        ' posted back to it. On a UI thread, the handler can therefore touch controls directly.
        Me.InvokeAsync("setNewProjectAvatar", New Object() {in0, in1, in2, in3}, Me.setNewProjectAvatarOperationCompleted, userState)
    End Sub

    ''' <summary>
    ''' Bridges the protocol's internal completion callback to the public event. Exceptions from the
    ''' call are not thrown here; they travel in the event arguments.
    ''' </summary>
    Private Sub OnsetNewProjectAvatarOperationCompleted(ByVal arg As Object)
        ' Raises the event only when a handler is attached. With no subscriber, the outcome of the
        ' call, including any error, is dropped without notice.
        If (Not (Me.setNewProjectAvatarCompletedEvent) Is Nothing) Then
            ' InvokeAsync always hands this callback an InvokeCompletedEventArgs, so the cast
            ' holds for every call started by setNewProjectAvatarAsync.
            Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg, System.Web.Services.Protocols.InvokeCompletedEventArgs)
            ' The operation returns nothing, so the plain AsyncCompletedEventArgs is enough.
            ' Handlers should test Error and Cancelled before assuming the call succeeded.
            RaiseEvent setNewProjectAvatarCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
        End If
    End Sub

    ''' <summary>
    ''' The base CancelAsync is Protected. Shadows re-declares it as Public so callers can cancel a
    ''' pending event-based call by the userState they passed. A cancelled call still raises the
    ''' completed event, with Cancelled set to True.
    ''' </summary>
    Public Shadows Sub CancelAsync(ByVal userState As Object)
        MyBase.CancelAsync(userState)
    End Sub
End Class

''' <summary>
''' SoapType places the class in the bean namespace so the encoded xsi:type names match the
''' service's types. Serializable also allows runtime serialization of the private fields.
''' DebuggerStepThrough makes the debugger skip these accessors when stepping.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteComment
    Private authorField As String

    Private bodyField As String

    ''' <summary>
    ''' A Nullable Date with no value is written as a nil element rather than a default date, so an
    ''' unset creation time stays distinguishable from any real one.
    ''' </summary>
    Private createdField As System.Nullable(Of Date)

    Private groupLevelField As String

    Private idField As String

    Private roleLevelField As String

    Private updateAuthorField As String

    Private updatedField As System.Nullable(Of Date)

    ''' <summary>
    ''' IsNullable set to True makes the serializer write Nothing as an element marked nil instead
    ''' of omitting it, and read a nil element back as Nothing.
    ''' </summary>
    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property author() As String
        Get
            Return Me.authorField
        End Get
        Set(ByVal value As String)
            Me.authorField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property body() As String
        Get
            Return Me.bodyField
        End Get
        Set(ByVal value As String)
            Me.bodyField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property created() As System.Nullable(Of Date)
        Get
            Return Me.createdField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.createdField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property groupLevel() As String
        Get
            Return Me.groupLevelField
        End Get
        Set(ByVal value As String)
            Me.groupLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property roleLevel() As String
        Get
            Return Me.roleLevelField
        End Get
        Set(ByVal value As String)
            Me.roleLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property updateAuthor() As String
        Get
            Return Me.updateAuthorField
        End Get
        Set(ByVal value As String)
            Me.updateAuthorField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property updated() As System.Nullable(Of Date)
        Get
            Return Me.updatedField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.updatedField = value
        End Set
    End Property
End Class

''' <summary>
''' Same attribute set and nil handling as RemoteComment, for a time entry with a nested set of
''' date, author and duration values.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteWorklog
    Private authorField As String

    Private commentField As String

    Private createdField As System.Nullable(Of Date)

    Private groupLevelField As String

    Private idField As String

    Private roleLevelIdField As String

    ''' <summary>
    ''' Nullable like the other dates, so callers must check HasValue before reading the start date.
    ''' </summary>
    Private startDateField As System.Nullable(Of Date)

    ''' <summary>
    ''' Holds the duration as text and is independent of timeSpentInSeconds. Nothing in this class
    ''' keeps the two in agreement when one of them is set.
    ''' </summary>
    Private timeSpentField As String

    ''' <summary>
    ''' A plain Long with no nullable marking: it is always written, and a missing element leaves 0.
    ''' A value of 0 therefore cannot be told apart from an unset one. For example, an hour and a
    ''' half is 5400.
    ''' </summary>
    Private timeSpentInSecondsField As Long

    Private updateAuthorField As String

    Private updatedField As System.Nullable(Of Date)

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property author() As String
        Get
            Return Me.authorField
        End Get
        Set(ByVal value As String)
            Me.authorField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property comment() As String
        Get
            Return Me.commentField
        End Get
        Set(ByVal value As String)
            Me.commentField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property created() As System.Nullable(Of Date)
        Get
            Return Me.createdField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.createdField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property groupLevel() As String
        Get
            Return Me.groupLevelField
        End Get
        Set(ByVal value As String)
            Me.groupLevelField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property roleLevelId() As String
        Get
            Return Me.roleLevelIdField
        End Get
        Set(ByVal value As String)
            Me.roleLevelIdField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property startDate() As System.Nullable(Of Date)
        Get
            Return Me.startDateField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.startDateField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property timeSpent() As String
        Get
            Return Me.timeSpentField
        End Get
        Set(ByVal value As String)
            Me.timeSpentField = value
        End Set
    End Property

    ''' <summary>
    ''' Has no SoapElement attribute because a non-nullable value type can never be nil.
    ''' </summary>
    Public Property timeSpentInSeconds() As Long
        Get
            Return Me.timeSpentInSecondsField
        End Get
        Set(ByVal value As Long)
            Me.timeSpentInSecondsField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property updateAuthor() As String
        Get
            Return Me.updateAuthorField
        End Get
        Set(ByVal value As String)
            Me.updateAuthorField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property updated() As System.Nullable(Of Date)
        Get
            Return Me.updatedField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.updatedField = value
        End Set
    End Property
End Class

''' <summary>
''' Carries an image as text together with its metadata; id and system are value types and are
''' always serialized.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteAvatar
    ''' <summary>
    ''' Base64 text of the image bytes; decode it with Convert.FromBase64String. Every 3 bytes
    ''' become 4 characters, so a 2,048-byte image yields 2,732 characters after padding.
    ''' </summary>
    Private base64DataField As String

    Private contentTypeField As String

    ''' <summary>
    ''' A non-nullable Long that defaults to 0 when the element is absent.
    ''' </summary>
    Private idField As Long

    Private ownerField As String

    ''' <summary>
    ''' A Boolean that defaults to False when the element is absent or when the object is newly
    ''' constructed.
    ''' </summary>
    Private systemField As Boolean

    Private typeField As String

    ''' <summary>
    ''' The Global prefix is needed throughout this class. VB names ignore case, so a bare System
    ''' here would bind to the class's own system property instead of the namespace.
    ''' </summary>
    <Global.System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property base64Data() As String
        Get
            Return Me.base64DataField
        End Get
        Set(ByVal value As String)
            Me.base64DataField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property contentType() As String
        Get
            Return Me.contentTypeField
        End Get
        Set(ByVal value As String)
            Me.contentTypeField = value
        End Set
    End Property

    Public Property id() As Long
        Get
            Return Me.idField
        End Get
        Set(ByVal value As Long)
            Me.idField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property owner() As String
        Get
            Return Me.ownerField
        End Get
        Set(ByVal value As String)
            Me.ownerField = value
        End Set
    End Property

    Public Property system() As Boolean
        Get
            Return Me.systemField
        End Get
        Set(ByVal value As Boolean)
            Me.systemField = value
        End Set
    End Property

    <Global.System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property
End Class

''' <summary>
''' Pairs one identifier with a list of string values sent as a SOAP-encoded array.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteFieldValue
    Private idField As String

    ''' <summary>
    ''' Nothing and a zero-length array serialize differently, as a nil element versus an empty
    ''' array. The receiver can therefore tell an absent list from an empty one.
    ''' </summary>
    Private valuesField() As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property values() As String()
        Get
            Return Me.valuesField
        End Get
        Set(ByVal value As String())
            Me.valuesField = value
        End Set
    End Property
End Class

''' <summary>
''' Describes one actor in a project role. Its users array is typed RemoteUser, so only that class
''' can appear in it.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteRoleActor
    Private descriptorField As String

    Private parameterField As String

    ''' <summary>
    ''' A nested RemoteProjectRole that serializes as its own encoded object; Nothing is sent as
    ''' nil.
    ''' </summary>
    Private projectRoleField As RemoteProjectRole

    Private typeField As String

    Private usersField() As RemoteUser

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property descriptor() As String
        Get
            Return Me.descriptorField
        End Get
        Set(ByVal value As String)
            Me.descriptorField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property parameter() As String
        Get
            Return Me.parameterField
        End Get
        Set(ByVal value As String)
            Me.parameterField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property projectRole() As RemoteProjectRole
        Get
            Return Me.projectRoleField
        End Get
        Set(ByVal value As RemoteProjectRole)
            Me.projectRoleField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property users() As RemoteUser()
        Get
            Return Me.usersField
        End Get
        Set(ByVal value As RemoteUser())
            Me.usersField = value
        End Set
    End Property
End Class

''' <summary>
''' Role description with an optional numeric id.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteProjectRole
    Private descriptionField As String

    ''' <summary>
    ''' Nullable Long, so a role can be sent without an id; callers read it through HasValue and
    ''' Value.
    ''' </summary>
    Private idField As System.Nullable(Of Long)

    Private nameField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property id() As System.Nullable(Of Long)
        Get
            Return Me.idField
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds contact and name strings to RemoteEntity. Through that base, a RemoteUser can appear
''' wherever a RemoteEntity is declared, such as RemotePermissionMapping.remoteEntities.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteUser
    Inherits RemoteEntity

    Private emailField As String

    Private fullnameField As String

    Private nameField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property email() As String
        Get
            Return Me.emailField
        End Get
        Set(ByVal value As String)
            Me.emailField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property fullname() As String
        Get
            Return Me.fullnameField
        End Get
        Set(ByVal value As String)
            Me.fullnameField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property
End Class

''' <summary>
''' An empty base whose only role is polymorphism. SoapInclude registers RemoteUser and RemoteGroup
''' so that xsi:type can select them. A new subclass must be listed here, or the serializer throws
''' InvalidOperationException when it meets an instance.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteUser)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteGroup))> _
Public Class RemoteEntity
End Class

''' <summary>
''' Second RemoteEntity subtype: a name plus member users.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteGroup
    Inherits RemoteEntity

    Private nameField As String

    ''' <summary>
    ''' Member list; Nothing arrives as nil, distinct from a group with zero members.
    ''' </summary>
    Private usersField() As RemoteUser

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property users() As RemoteUser()
        Get
            Return Me.usersField
        End Get
        Set(ByVal value As RemoteUser())
            Me.usersField = value
        End Set
    End Property
End Class

''' <summary>
''' SoapInclude lets a member typed RemoteRoleActors carry a RemoteProjectRoleActors, which adds a
''' project.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteProjectRoleActors))> _
Public Class RemoteRoleActors
    Private projectRoleField As RemoteProjectRole

    ''' <summary>
    ''' Actor entries and the flat users list below are separate arrays, and no code here derives
    ''' one from the other.
    ''' </summary>
    Private roleActorsField() As RemoteRoleActor

    Private usersField() As RemoteUser

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property projectRole() As RemoteProjectRole
        Get
            Return Me.projectRoleField
        End Get
        Set(ByVal value As RemoteProjectRole)
            Me.projectRoleField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property roleActors() As RemoteRoleActor()
        Get
            Return Me.roleActorsField
        End Get
        Set(ByVal value As RemoteRoleActor())
            Me.roleActorsField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property users() As RemoteUser()
        Get
            Return Me.usersField
        End Get
        Set(ByVal value As RemoteUser())
            Me.usersField = value
        End Set
    End Property
End Class

''' <summary>
''' Extends RemoteRoleActors with the project the role applies to, inheriting projectRole,
''' roleActors and users.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteProjectRoleActors
    Inherits RemoteRoleActors

    ''' <summary>
    ''' Typed RemoteProject, so it carries id and name from its base classes as well.
    ''' </summary>
    Private projectField As RemoteProject

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property project() As RemoteProject
        Get
            Return Me.projectField
        End Get
        Set(ByVal value As RemoteProject)
            Me.projectField = value
        End Set
    End Property
End Class

''' <summary>
''' Inherits name from AbstractNamedRemoteEntity and a string id from AbstractRemoteEntity, so those
''' two values are not declared again here.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteProject
    Inherits AbstractNamedRemoteEntity

    Private descriptionField As String

    ''' <summary>
    ''' Typed RemoteScheme, which can also hold a RemotePermissionScheme through SoapInclude. Code
    ''' reading it should type-test before casting.
    ''' </summary>
    Private issueSecuritySchemeField As RemoteScheme

    Private keyField As String

    Private leadField As String

    Private notificationSchemeField As RemoteScheme

    ''' <summary>
    ''' Declared with the derived type, so only a RemotePermissionScheme can appear here, along with
    ''' its permission mappings.
    ''' </summary>
    Private permissionSchemeField As RemotePermissionScheme

    Private projectUrlField As String

    Private urlField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property issueSecurityScheme() As RemoteScheme
        Get
            Return Me.issueSecuritySchemeField
        End Get
        Set(ByVal value As RemoteScheme)
            Me.issueSecuritySchemeField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property key() As String
        Get
            Return Me.keyField
        End Get
        Set(ByVal value As String)
            Me.keyField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property lead() As String
        Get
            Return Me.leadField
        End Get
        Set(ByVal value As String)
            Me.leadField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property notificationScheme() As RemoteScheme
        Get
            Return Me.notificationSchemeField
        End Get
        Set(ByVal value As RemoteScheme)
            Me.notificationSchemeField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property permissionScheme() As RemotePermissionScheme
        Get
            Return Me.permissionSchemeField
        End Get
        Set(ByVal value As RemotePermissionScheme)
            Me.permissionSchemeField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property projectUrl() As String
        Get
            Return Me.projectUrlField
        End Get
        Set(ByVal value As String)
            Me.projectUrlField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property url() As String
        Get
            Return Me.urlField
        End Get
        Set(ByVal value As String)
            Me.urlField = value
        End Set
    End Property
End Class

''' <summary>
''' Base scheme record. SoapInclude lets RemotePermissionScheme instances travel in members typed
''' RemoteScheme.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemotePermissionScheme))> _
Public Class RemoteScheme
    Private descriptionField As String

    ''' <summary>
    ''' Nullable Long id, nil when absent. Unlike AbstractRemoteEntity's id, it is numeric, so
    ''' matching ids across these classes needs a conversion.
    ''' </summary>
    Private idField As System.Nullable(Of Long)

    Private nameField As String

    Private typeField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property description() As String
        Get
            Return Me.descriptionField
        End Get
        Set(ByVal value As String)
            Me.descriptionField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property id() As System.Nullable(Of Long)
        Get
            Return Me.idField
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            Me.idField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property type() As String
        Get
            Return Me.typeField
        End Get
        Set(ByVal value As String)
            Me.typeField = value
        End Set
    End Property
End Class

''' <summary>
''' Adds permission mappings to a scheme and inherits description, id, name and type.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemotePermissionScheme
    Inherits RemoteScheme

    ''' <summary>
    ''' Each mapping pairs one permission with the entities that hold it; Nothing arrives as nil.
    ''' </summary>
    Private permissionMappingsField() As RemotePermissionMapping

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property permissionMappings() As RemotePermissionMapping()
        Get
            Return Me.permissionMappingsField
        End Get
        Set(ByVal value As RemotePermissionMapping())
            Me.permissionMappingsField = value
        End Set
    End Property
End Class

''' <summary>
''' Links one RemotePermission to the entities granted it.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemotePermissionMapping
    Private permissionField As RemotePermission

    ''' <summary>
    ''' Declared as the base RemoteEntity, so elements may be RemoteUser or RemoteGroup instances.
    ''' Callers must test each element with TypeOf before using the fields of either subtype.
    ''' </summary>
    Private remoteEntitiesField() As RemoteEntity

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property permission() As RemotePermission
        Get
            Return Me.permissionField
        End Get
        Set(ByVal value As RemotePermission)
            Me.permissionField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property remoteEntities() As RemoteEntity()
        Get
            Return Me.remoteEntitiesField
        End Get
        Set(ByVal value As RemoteEntity())
            Me.remoteEntitiesField = value
        End Set
    End Property
End Class

''' <summary>
''' Names a permission and carries its optional numeric code.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemotePermission
    Private nameField As String

    ''' <summary>
    ''' Nullable Long; code reading it must check HasValue, since a nil element leaves it empty.
    ''' </summary>
    Private permissionField As System.Nullable(Of Long)

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property permission() As System.Nullable(Of Long)
        Get
            Return Me.permissionField
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            Me.permissionField = value
        End Set
    End Property
End Class

''' <summary>
''' MustInherit, so the serializer never creates it directly and must find a concrete type through
''' xsi:type among the types listed in its SoapInclude attributes. Adds only a nullable name to the
''' string id inherited from AbstractRemoteEntity.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteProject)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteField)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteFilter))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteSecurityLevel)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteVersion)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteNamedObject))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteIssueType)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemotePriority)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteResolution))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteStatus)), System.Xml.Serialization.SoapIncludeAttribute(GetType(AbstractRemoteConstant)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteComponent))> _
Public MustInherit Class AbstractNamedRemoteEntity
    Inherits AbstractRemoteEntity

    Private nameField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property
End Class

''' <summary>
''' Root of the named-entity hierarchy; its SoapInclude list covers derived types at every depth so
''' members typed as this class can be deserialized into any of them.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteIssue)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteAttachment))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteProject)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteField)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteFilter))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(AbstractNamedRemoteEntity)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteSecurityLevel)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteVersion)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteNamedObject))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteIssueType)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemotePriority)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteResolution))> _
<System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteStatus)), System.Xml.Serialization.SoapIncludeAttribute(GetType(AbstractRemoteConstant)), System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteComponent))> _
Public MustInherit Class AbstractRemoteEntity
    ''' <summary>
    ''' The id here is a String, whereas RemoteScheme, RemoteProjectRole and RemoteAvatar use
    ''' numeric ids.
    ''' </summary>
    Private idField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property id() As String
        Get
            Return Me.idField
        End Get
        Set(ByVal value As String)
            Me.idField = value
        End Set
    End Property
End Class

''' <summary>
''' Attachment metadata on top of the string id inherited from AbstractRemoteEntity; it carries no
''' file content, only its description.
''' </summary>
<System.Xml.Serialization.SoapTypeAttribute([Namespace]:="http://beans.soap.rpc.jira.atlassian.com")> _
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
<System.SerializableAttribute()> _
<System.Diagnostics.DebuggerStepThroughAttribute()> _
<System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class RemoteAttachment
    Inherits AbstractRemoteEntity

    Private authorField As String

    Private createdField As System.Nullable(Of Date)

    Private filenameField As String

    ''' <summary>
    ''' A Nullable Long, nil when the size is not sent; callers should test HasValue before doing
    ''' arithmetic with it.
    ''' </summary>
    Private filesizeField As System.Nullable(Of Long)

    Private mimetypeField As String

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property author() As String
        Get
            Return Me.authorField
        End Get
        Set(ByVal value As String)
            Me.authorField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property created() As System.Nullable(Of Date)
        Get
            Return Me.createdField
        End Get
        Set(ByVal value As System.Nullable(Of Date))
            Me.createdField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property filename() As String
        Get
            Return Me.filenameField
        End Get
        Set(ByVal value As String)
            Me.filenameField = value
        End Set
    End Property

    ''' <summary>
    ''' IsNullable lets a missing size travel as nil, so it is never confused with a real size of
    ''' zero.
    ''' </summary>
    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property filesize() As System.Nullable(Of Long)
        Get
            Return Me.filesizeField
        End Get
        Set(ByVal value As System.Nullable(Of Long))
            Me.filesizeField = value
        End Set
    End Property

    <System.Xml.Serialization.SoapElementAttribute(IsNullable:=True)> _
    Public Property mimetype() As String
        Get
            Return Me.mimetypeField
        End Get
        Set(ByVal value As String)
            Me.mimetypeField = value
        End Set
    End Property
End Class
