' Declares a client proxy for a remote issue-tracking SOAP service, built on
' SoapHttpClientProtocol, which handles message serialization and HTTP transport. The constructor
' runs the base setup first and then points Url at a fixed default endpoint, so a caller who needs
' another server must assign Url before the first call. For each remote operation the class holds
' a SendOrPostCallback field, and for the first group of operations it also declares a public
' Completed event typed by a handler delegate of matching name. The SoapInclude attributes tell
' XmlSerializer about the listed types, so it can recognize them in SOAP-encoded messages.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42"),  _
 System.Diagnostics.DebuggerStepThroughAttribute(),  _
 System.ComponentModel.DesignerCategoryAttribute("code"),  _
 System.Web.Services.WebServiceBindingAttribute(Name:="jirasoapservice-v2SoapBinding", [Namespace]:="http://tracker.example:8080/rpc/soap/jirasoapservice-v2"),  _
 System.Xml.Serialization.SoapIncludeAttribute(GetType(AbstractRemoteEntity)),  _
 System.Xml.Serialization.SoapIncludeAttribute(GetType(RemotePermissionMapping)),  _
 System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteCustomFieldValue)),  _
 System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteRoleActor)),  _
 System.Xml.Serialization.SoapIncludeAttribute(GetType(RemoteFieldValue))>  _
Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    
    ''' <summary>
    ''' Each SOAP operation has its own SendOrPostCallback field, named after the operation. The
    ''' delegate type takes a single Object state argument and is the form that
    ''' SynchronizationContext.Post and AsyncOperation.PostOperationCompleted accept. As
    ''' instance fields, each starts as Nothing and belongs to one proxy instance. Two proxies
    ''' therefore never share these callbacks.
    ''' </summary>
    Private getCommentOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Names follow one scheme. The field is the operation name plus OperationCompleted, and the
    ''' public event is the operation name plus Completed, such as createGroupCompleted. Renaming an
    ''' operation means renaming both together.
    ''' </summary>
    Private createGroupOperationCompleted As System.Threading.SendOrPostCallback
    Private getServerInfoOperationCompleted As System.Threading.SendOrPostCallback
    Private getGroupOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' login and logout each have their own field. Wiring either one to the other's callback would
    ''' route one operation's completion to the other's handler.
    ''' </summary>
    Private loginOperationCompleted As System.Threading.SendOrPostCallback
    Private getUserOperationCompleted As System.Threading.SendOrPostCallback
    Private getComponentsOperationCompleted As System.Threading.SendOrPostCallback
    Private createUserOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getIssue and getIssueById, further down, are different operations. Keep each completion tied
    ''' to its own field rather than sharing one.
    ''' </summary>
    Private getIssueOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' createIssue and createIssueWithSecurityLevel, further down, are two operations with two
    ''' fields. Adding the security-level variant did not change this one.
    ''' </summary>
    Private createIssueOperationCompleted As System.Threading.SendOrPostCallback
    Private getAvailableActionsOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' There are two parallel pairs: getSubTaskIssueTypes with getSubTaskIssueTypesForProject, and
    ''' getIssueTypes with getIssueTypesForProject. Each of the four has its own field.
    ''' </summary>
    Private getSubTaskIssueTypesOperationCompleted As System.Threading.SendOrPostCallback
    Private getConfigurationOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' createProject, updateProject and createProjectFromObject (further down) are three separate
    ''' fields. Object-based creation does not reuse this callback.
    ''' </summary>
    Private createProjectOperationCompleted As System.Threading.SendOrPostCallback
    Private updateProjectOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Four project lookups exist: getProjectByKey, getProjectById, getProjectWithSchemesById and
    ''' getProjectsNoSchemes. Each is declared once with its own field.
    ''' </summary>
    Private getProjectByKeyOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' removeAllRoleActorsByProject here and removeAllRoleActorsByNameAndType further down are
    ''' distinct operations, so each needs its own field.
    ''' </summary>
    Private removeAllRoleActorsByProjectOperationCompleted As System.Threading.SendOrPostCallback
    Private getPrioritiesOperationCompleted As System.Threading.SendOrPostCallback
    Private getResolutionsOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssueTypesOperationCompleted As System.Threading.SendOrPostCallback
    Private getStatusesOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getProjectRoles and getProjectRole differ by a single letter. When editing or wiring them,
    ''' check which one is meant.
    ''' </summary>
    Private getProjectRolesOperationCompleted As System.Threading.SendOrPostCallback
    Private getProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private getProjectRoleActorsOperationCompleted As System.Threading.SendOrPostCallback
    Private getDefaultRoleActorsOperationCompleted As System.Threading.SendOrPostCallback
    Private removeAllRoleActorsByNameAndTypeOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' The project-role lifecycle covers delete, update, create and the isProjectRoleNameUnique
    ''' check. That is four fields, one per operation.
    ''' </summary>
    Private deleteProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private updateProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private createProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private isProjectRoleNameUniqueOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' There are four actor fields: add and remove for project-role actors, then the same pair for
    ''' default actors. Keep the default and non-default variants apart.
    ''' </summary>
    Private addActorsToProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private removeActorsFromProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private addDefaultActorsToProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    Private removeDefaultActorsFromProjectRoleOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' The associated-scheme lookups differ from getNotificationSchemes and getPermissionSchemes
    ''' further down. Those are four operations with four fields.
    ''' </summary>
    Private getAssociatedNotificationSchemesOperationCompleted As System.Threading.SendOrPostCallback
    Private getAssociatedPermissionSchemesOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteProjectOperationCompleted As System.Threading.SendOrPostCallback
    Private getProjectByIdOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Version handling spans getVersions here, releaseVersion and archiveVersion below, and
    ''' addVersion near the end. Each has its own field.
    ''' </summary>
    Private getVersionsOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getCustomFields and refreshCustomFields, near the end, are separate operations with separate
    ''' fields.
    ''' </summary>
    Private getCustomFieldsOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getComments differs from getComment at the top by one letter. Each has its own field.
    ''' </summary>
    Private getCommentsOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getFavouriteFilters and getSavedFilters, near the end, are two different operations, each
    ''' with its own field.
    ''' </summary>
    Private getFavouriteFiltersOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' releaseVersion and archiveVersion are separate operations, each with its own callback,
    ''' so a handler for one never receives completions of the other.
    ''' </summary>
    Private releaseVersionOperationCompleted As System.Threading.SendOrPostCallback
    Private archiveVersionOperationCompleted As System.Threading.SendOrPostCallback
    Private updateIssueOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getFieldsForEdit and getFieldsForAction, further down, are distinct operations. Neither
    ''' shares the other's field.
    ''' </summary>
    Private getFieldsForEditOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssueTypesForProjectOperationCompleted As System.Threading.SendOrPostCallback
    Private getSubTaskIssueTypesForProjectOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Group membership uses this add/remove pair. The group itself is handled by createGroup above
    ''' and by updateGroup and deleteGroup near the end.
    ''' </summary>
    Private addUserToGroupOperationCompleted As System.Threading.SendOrPostCallback
    Private removeUserFromGroupOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getSecurityLevel and getSecurityLevels differ by one letter, and getSecuritySchemes near the
    ''' end is a third, separate field.
    ''' </summary>
    Private getSecurityLevelOperationCompleted As System.Threading.SendOrPostCallback
    Private addCommentOperationCompleted As System.Threading.SendOrPostCallback
    Private logoutOperationCompleted As System.Threading.SendOrPostCallback
    Private getProjectWithSchemesByIdOperationCompleted As System.Threading.SendOrPostCallback
    Private getSecurityLevelsOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' There are four avatar fields: get all, set, get one and delete. The plural and singular
    ''' getters are easy to confuse.
    ''' </summary>
    Private getProjectAvatarsOperationCompleted As System.Threading.SendOrPostCallback
    Private setProjectAvatarOperationCompleted As System.Threading.SendOrPostCallback
    Private getProjectAvatarOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteProjectAvatarOperationCompleted As System.Threading.SendOrPostCallback
    Private getNotificationSchemesOperationCompleted As System.Threading.SendOrPostCallback
    Private getPermissionSchemesOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Permission schemes are handled by getAllPermissions, createPermissionScheme,
    ''' addPermissionTo, deletePermissionFrom and deletePermissionScheme, one field each.
    ''' </summary>
    Private getAllPermissionsOperationCompleted As System.Threading.SendOrPostCallback
    Private createPermissionSchemeOperationCompleted As System.Threading.SendOrPostCallback
    Private addPermissionToOperationCompleted As System.Threading.SendOrPostCallback
    Private deletePermissionFromOperationCompleted As System.Threading.SendOrPostCallback
    Private deletePermissionSchemeOperationCompleted As System.Threading.SendOrPostCallback
    Private createIssueWithSecurityLevelOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' addAttachmentsToIssue and addBase64EncodedAttachmentsToIssue, near the end, are separate
    ''' operations with separate fields.
    ''' </summary>
    Private addAttachmentsToIssueOperationCompleted As System.Threading.SendOrPostCallback
    Private getAttachmentsFromIssueOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteIssueOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' The permission check for editing a comment and editComment itself are two operations. Each
    ''' keeps its own field.
    ''' </summary>
    Private hasPermissionToEditCommentOperationCompleted As System.Threading.SendOrPostCallback
    Private editCommentOperationCompleted As System.Threading.SendOrPostCallback
    Private getFieldsForActionOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' progressWorkflowAction sits with getAvailableActions and getFieldsForAction as three
    ''' separate workflow fields.
    ''' </summary>
    Private progressWorkflowActionOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssueByIdOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' The three worklog verbs (add, delete, update) each come in three estimate variants. That
    ''' makes nine distinct operations and nine fields. Keep them one-to-one with the operations
    ''' when adding or renaming any.
    ''' </summary>
    Private addWorklogWithNewRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private addWorklogAndAutoAdjustRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private addWorklogAndRetainRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteWorklogWithNewRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteWorklogAndAutoAdjustRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteWorklogAndRetainRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private updateWorklogWithNewRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private updateWorklogAndAutoAdjustRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    Private updateWorklogAndRetainRemainingEstimateOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' getWorklogs stands outside the nine estimate variants and has exactly one field.
    ''' </summary>
    Private getWorklogsOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' There are three worklog permission checks, one each for create, delete and update. They have
    ''' no estimate variants, so there are three fields, not nine.
    ''' </summary>
    Private hasPermissionToCreateWorklogOperationCompleted As System.Threading.SendOrPostCallback
    Private hasPermissionToDeleteWorklogOperationCompleted As System.Threading.SendOrPostCallback
    Private hasPermissionToUpdateWorklogOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Resolution date comes in two lookups, by key and by id. That means two fields.
    ''' </summary>
    Private getResolutionDateByKeyOperationCompleted As System.Threading.SendOrPostCallback
    Private getResolutionDateByIdOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' The search operations below are separate calls with their own callbacks, even where they
    ''' differ only by a project or a limit argument.
    ''' </summary>
    Private getIssueCountForFilterOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssuesFromTextSearchOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssuesFromTextSearchWithProjectOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssuesFromJqlSearchOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' deleteUser pairs with createUser above, but each keeps its own field.
    ''' </summary>
    Private deleteUserOperationCompleted As System.Threading.SendOrPostCallback
    Private updateGroupOperationCompleted As System.Threading.SendOrPostCallback
    Private deleteGroupOperationCompleted As System.Threading.SendOrPostCallback
    Private refreshCustomFieldsOperationCompleted As System.Threading.SendOrPostCallback
    Private getSavedFiltersOperationCompleted As System.Threading.SendOrPostCallback
    Private addBase64EncodedAttachmentsToIssueOperationCompleted As System.Threading.SendOrPostCallback
    Private createProjectFromObjectOperationCompleted As System.Threading.SendOrPostCallback
    Private getSecuritySchemesOperationCompleted As System.Threading.SendOrPostCallback
    Private addVersionOperationCompleted As System.Threading.SendOrPostCallback
    ''' <summary>
    ''' Filter results come in two variants, plain and with a limit. Text search has three: plain,
    ''' with project and with limit.
    ''' </summary>
    Private getIssuesFromFilterOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssuesFromFilterWithLimitOperationCompleted As System.Threading.SendOrPostCallback
    Private getIssuesFromTextSearchWithLimitOperationCompleted As System.Threading.SendOrPostCallback
    Private getProjectsNoSchemesOperationCompleted As System.Threading.SendOrPostCallback
    
    '''<remarks/>
    Public Sub New()
        ' In Visual Basic an explicit MyBase.New must be the first statement of the
        ' constructor. The SoapHttpClientProtocol base therefore finishes its own setup before
        ' the endpoint below is assigned, and the assignment here takes precedence over any
        ' default the base set.
        MyBase.New
        ' This sets the default endpoint every new instance starts with. To reach another
        ' server, assign Url after construction and before the first call. The Namespace in
        ' the WebServiceBinding attribute names the XML namespace of the SOAP messages, not
        ' the address. It stays as it is when only the server location changes.
        Me.Url = "http://tracker.example:8080/rpc/soap/jirasoapservice-v2"
        
    End Sub
    
    '''<remarks/>
    Public Event getCommentCompleted As getCommentCompletedEventHandler
    
    '''<remarks/>
    Public Event createGroupCompleted As createGroupCompletedEventHandler
    
    '''<remarks/>
    Public Event getServerInfoCompleted As getServerInfoCompletedEventHandler
    
    '''<remarks/>
    Public Event getGroupCompleted As getGroupCompletedEventHandler
    
    '''<remarks/>
    Public Event loginCompleted As loginCompletedEventHandler
    
    '''<remarks/>
    Public Event getUserCompleted As getUserCompletedEventHandler
    
    '''<remarks/>
    Public Event getComponentsCompleted As getComponentsCompletedEventHandler
    
    '''<remarks/>
    Public Event createUserCompleted As createUserCompletedEventHandler
    
    '''<remarks/>
    Public Event getIssueCompleted As getIssueCompletedEventHandler
    
    '''<remarks/>
    Public Event createIssueCompleted As createIssueCompletedEventHandler
    
    '''<remarks/>
    Public Event getAvailableActionsCompleted As getAvailableActionsCompletedEventHandler
    
    '''<remarks/>
    Public Event getSubTaskIssueTypesCompleted As getSubTaskIssueTypesCompletedEventHandler
    
    '''<remarks/>
    Public Event getConfigurationCompleted As getConfigurationCompletedEventHandler
    
    '''<remarks/>
    Public Event createProjectCompleted As createProjectCompletedEventHandler
    
    '''<remarks/>
    Public Event updateProjectCompleted As updateProjectCompletedEventHandler
    
    '''<remarks/>
    Public Event getProjectByKeyCompleted As getProjectByKeyCompletedEventHandler
    
    '''<remarks/>
    Public Event removeAllRoleActorsByProjectCompleted As removeAllRoleActorsByProjectCompletedEventHandler
    
    '''<remarks/>
    Public Event getPrioritiesCompleted As getPrioritiesCompletedEventHandler
    
    '''<remarks/>
    Public Event getResolutionsCompleted As getResolutionsCompletedEventHandler
    
End Class
