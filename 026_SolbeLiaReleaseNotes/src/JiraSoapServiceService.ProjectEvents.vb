' Declares the completion events of a SOAP web-service client class built on
' SoapHttpClientProtocol. There is one Public Event per remote operation, each named after that
' operation with a Completed suffix. Callers subscribe with AddHandler, or with a WithEvents field
' and Handles, and a handler runs whenever the class raises the matching event; if nothing is
' subscribed, RaiseEvent on that event does nothing. Each event gets its parameter list from its
' own delegate type, so a handler must match that delegate rather than a shared signature. Option
' Strict Off allows late binding and implicit narrowing conversions in this file's code.
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Partial Public Class JiraSoapServiceService
    Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

    ''' <summary>
    ''' The event is declared As a named delegate type rather than with an inline parameter list, so
    ''' getIssueTypesCompletedEventHandler fixes the handler signature; every event in this file
    ''' follows that pattern.
    ''' </summary>
    Public Event getIssueTypesCompleted As getIssueTypesCompletedEventHandler

    Public Event getStatusesCompleted As getStatusesCompletedEventHandler

    ''' <summary>
    ''' This event and the ones through removeDefaultActorsFromProjectRoleCompleted share
    ''' project-role operation names. Like all events here, they are multicast, so several handlers
    ''' may subscribe to one event and each runs in the order it was added.
    ''' </summary>
    Public Event getProjectRolesCompleted As getProjectRolesCompletedEventHandler

    Public Event getProjectRoleCompleted As getProjectRoleCompletedEventHandler

    Public Event getProjectRoleActorsCompleted As getProjectRoleActorsCompletedEventHandler

    Public Event getDefaultRoleActorsCompleted As getDefaultRoleActorsCompletedEventHandler

    Public Event removeAllRoleActorsByNameAndTypeCompleted As removeAllRoleActorsByNameAndTypeCompletedEventHandler

    Public Event deleteProjectRoleCompleted As deleteProjectRoleCompletedEventHandler

    Public Event updateProjectRoleCompleted As updateProjectRoleCompletedEventHandler

    Public Event createProjectRoleCompleted As createProjectRoleCompletedEventHandler

    Public Event isProjectRoleNameUniqueCompleted As isProjectRoleNameUniqueCompletedEventHandler

    Public Event addActorsToProjectRoleCompleted As addActorsToProjectRoleCompletedEventHandler

    Public Event removeActorsFromProjectRoleCompleted As removeActorsFromProjectRoleCompletedEventHandler

    Public Event addDefaultActorsToProjectRoleCompleted As addDefaultActorsToProjectRoleCompletedEventHandler

    Public Event removeDefaultActorsFromProjectRoleCompleted As removeDefaultActorsFromProjectRoleCompletedEventHandler

    ''' <summary>
    ''' A handler removed with RemoveHandler stops receiving this event. A handler never removed
    ''' keeps its owner reachable for as long as this client instance lives.
    ''' </summary>
    Public Event getAssociatedNotificationSchemesCompleted As getAssociatedNotificationSchemesCompletedEventHandler

    Public Event getAssociatedPermissionSchemesCompleted As getAssociatedPermissionSchemesCompletedEventHandler

    Public Event deleteProjectCompleted As deleteProjectCompletedEventHandler

    Public Event getProjectByIdCompleted As getProjectByIdCompletedEventHandler

    Public Event getVersionsCompleted As getVersionsCompletedEventHandler

    Public Event getCustomFieldsCompleted As getCustomFieldsCompletedEventHandler

    Public Event getCommentsCompleted As getCommentsCompletedEventHandler

    Public Event getFavouriteFiltersCompleted As getFavouriteFiltersCompletedEventHandler

    ''' <summary>
    ''' This event and archiveVersionCompleted are separate events, so a subscriber to one is not
    ''' notified when the other is raised.
    ''' </summary>
    Public Event releaseVersionCompleted As releaseVersionCompletedEventHandler

    Public Event archiveVersionCompleted As archiveVersionCompletedEventHandler

    Public Event updateIssueCompleted As updateIssueCompletedEventHandler

    Public Event getFieldsForEditCompleted As getFieldsForEditCompletedEventHandler

    Public Event getIssueTypesForProjectCompleted As getIssueTypesForProjectCompletedEventHandler

    Public Event getSubTaskIssueTypesForProjectCompleted As getSubTaskIssueTypesForProjectCompletedEventHandler

    Public Event addUserToGroupCompleted As addUserToGroupCompletedEventHandler

    Public Event removeUserFromGroupCompleted As removeUserFromGroupCompletedEventHandler

    Public Event getSecurityLevelCompleted As getSecurityLevelCompletedEventHandler

    Public Event addCommentCompleted As addCommentCompletedEventHandler

    ''' <summary>
    ''' Handlers for this event are called on whatever thread raises it, so a handler that touches
    ''' UI state must marshal back itself.
    ''' </summary>
    Public Event logoutCompleted As logoutCompletedEventHandler

    Public Event getProjectWithSchemesByIdCompleted As getProjectWithSchemesByIdCompletedEventHandler

    Public Event getSecurityLevelsCompleted As getSecurityLevelsCompletedEventHandler

    Public Event getProjectAvatarsCompleted As getProjectAvatarsCompletedEventHandler

    Public Event setProjectAvatarCompleted As setProjectAvatarCompletedEventHandler

    Public Event getProjectAvatarCompleted As getProjectAvatarCompletedEventHandler

    Public Event deleteProjectAvatarCompleted As deleteProjectAvatarCompletedEventHandler

    Public Event getNotificationSchemesCompleted As getNotificationSchemesCompletedEventHandler

    Public Event getPermissionSchemesCompleted As getPermissionSchemesCompletedEventHandler

    Public Event getAllPermissionsCompleted As getAllPermissionsCompletedEventHandler

    Public Event createPermissionSchemeCompleted As createPermissionSchemeCompletedEventHandler

    Public Event addPermissionToCompleted As addPermissionToCompletedEventHandler

    Public Event deletePermissionFromCompleted As deletePermissionFromCompletedEventHandler

    Public Event deletePermissionSchemeCompleted As deletePermissionSchemeCompletedEventHandler

    Public Event createIssueWithSecurityLevelCompleted As createIssueWithSecurityLevelCompletedEventHandler

    Public Event addAttachmentsToIssueCompleted As addAttachmentsToIssueCompletedEventHandler

    ''' <summary>
    ''' This is the last declared event. A further operation's completion event would follow the
    ''' same form, naming a delegate type whose signature every handler of that event must match.
    ''' </summary>
    Public Event getAttachmentsFromIssueCompleted As getAttachmentsFromIssueCompletedEventHandler
End Class
