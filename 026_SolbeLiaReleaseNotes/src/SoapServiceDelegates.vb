''' <summary>
''' Handlers typed with plain AsyncCompletedEventArgs receive only Error, Cancelled and UserState,
''' so no result value reaches them. Check Error and Cancelled before assuming the call succeeded.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addActorsToProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' Handlers with an operation-specific args type receive that operation's outcome through e, so
''' the signature must keep the type that matches its operation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addAttachmentsToIssueCompletedEventHandler(ByVal sender As Object, ByVal e As addAttachmentsToIssueCompletedEventArgs)

''' <summary>
''' The base64 variant names its own args type rather than sharing one with addAttachmentsToIssue,
''' so each of the two attachment operations needs a handler declared against its own type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addBase64EncodedAttachmentsToIssueCompletedEventHandler(ByVal sender As Object, ByVal e As addBase64EncodedAttachmentsToIssueCompletedEventArgs)

''' <summary>
''' addComment reports through plain AsyncCompletedEventArgs, so a handler learns only whether the
''' call failed or was cancelled. When several calls are pending at once, telling them apart relies
''' on UserState.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addCommentCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' Like addActorsToProjectRole, the default-actors variant passes no result, so both role-actor
''' additions are judged only by Error and Cancelled.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addDefaultActorsToProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' Adding and removing a permission (see deletePermissionFromCompletedEventHandler) both use
''' operation-specific args, unlike most add/delete pairs here, where only the add side carries a
''' typed args class.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addPermissionToCompletedEventHandler(ByVal sender As Object, ByVal e As addPermissionToCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addUserToGroupCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' addVersion has its own args type, while archiveVersion below uses plain AsyncCompletedEventArgs.
''' Code that handles both must not assume they share an argument type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addVersionCompletedEventHandler(ByVal sender As Object, ByVal e As addVersionCompletedEventArgs)

''' <summary>
''' The three worklog additions each get a separate args type even though they differ only in how
''' the remaining estimate is treated, so one handler cannot be typed for all three.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addWorklogAndAutoAdjustRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As addWorklogAndAutoAdjustRemainingEstimateCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addWorklogAndRetainRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As addWorklogAndRetainRemainingEstimateCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub addWorklogWithNewRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As addWorklogWithNewRemainingEstimateCompletedEventArgs)

''' <summary>
''' archiveVersion yields no result object, so a handler confirms the change only by finding Error
''' empty and Cancelled false.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub archiveVersionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' createGroup carries a typed args class, while deleteGroup further down uses plain
''' AsyncCompletedEventArgs. Switching a handler between the two means changing its parameter type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createGroupCompletedEventHandler(ByVal sender As Object, ByVal e As createGroupCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createIssueCompletedEventHandler(ByVal sender As Object, ByVal e As createIssueCompletedEventArgs)

''' <summary>
''' The security-level variant of issue creation has an args type separate from createIssue's, so a
''' handler written for plain createIssue does not fit this signature as declared.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createIssueWithSecurityLevelCompletedEventHandler(ByVal sender As Object, ByVal e As createIssueWithSecurityLevelCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createPermissionSchemeCompletedEventHandler(ByVal sender As Object, ByVal e As createPermissionSchemeCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createProjectCompletedEventHandler(ByVal sender As Object, ByVal e As createProjectCompletedEventArgs)

''' <summary>
''' Both project-creation variants use distinct args types, so handlers for them are not
''' interchangeable by signature.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createProjectFromObjectCompletedEventHandler(ByVal sender As Object, ByVal e As createProjectFromObjectCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As createProjectRoleCompletedEventArgs)

''' <summary>
''' createUser has a typed args class, while deleteUser below reports only through plain
''' AsyncCompletedEventArgs.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub createUserCompletedEventHandler(ByVal sender As Object, ByVal e As createUserCompletedEventArgs)

''' <summary>
''' From here through the worklog deletions, every delegate takes plain AsyncCompletedEventArgs
''' except deletePermissionFrom, so these completions pass no result value.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteGroupCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteIssueCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' deletePermissionFrom is the one delete operation in this file whose handler receives an
''' operation-specific args type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deletePermissionFromCompletedEventHandler(ByVal sender As Object, ByVal e As deletePermissionFromCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deletePermissionSchemeCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' deleteProjectAvatar, like the other plain-args deletions, gives its handler only Error,
''' Cancelled and UserState to work with.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteProjectAvatarCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteProjectCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteUserCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' The worklog deletions all use plain args, while their three add counterparts above each have a
''' typed args class. Handlers for an add and its matching delete therefore cannot share one
''' parameter type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteWorklogAndAutoAdjustRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteWorklogAndRetainRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub deleteWorklogWithNewRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

''' <summary>
''' editComment uses its own args type, while addComment near the top uses plain
''' AsyncCompletedEventArgs, so comment handlers differ in signature depending on the operation.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub editCommentCompletedEventHandler(ByVal sender As Object, ByVal e As editCommentCompletedEventArgs)

''' <summary>
''' Every get operation from here to the end of the file names an operation-specific args type,
''' matching the second summary: each handler receives its call's outcome through e.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getAllPermissionsCompletedEventHandler(ByVal sender As Object, ByVal e As getAllPermissionsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getAssociatedNotificationSchemesCompletedEventHandler(ByVal sender As Object, ByVal e As getAssociatedNotificationSchemesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getAssociatedPermissionSchemesCompletedEventHandler(ByVal sender As Object, ByVal e As getAssociatedPermissionSchemesCompletedEventArgs)

''' <summary>
''' Every delegate in this file is a Sub, so a handler returns nothing to the caller that raised the
''' event. Any data the handler needs must come from e.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getAttachmentsFromIssueCompletedEventHandler(ByVal sender As Object, ByVal e As getAttachmentsFromIssueCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getAvailableActionsCompletedEventHandler(ByVal sender As Object, ByVal e As getAvailableActionsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getCommentCompletedEventHandler(ByVal sender As Object, ByVal e As getCommentCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getCommentsCompletedEventHandler(ByVal sender As Object, ByVal e As getCommentsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getComponentsCompletedEventHandler(ByVal sender As Object, ByVal e As getComponentsCompletedEventArgs)

''' <summary>
''' The sender parameter is declared As Object throughout, so a handler has to cast it before using
''' it as any more specific type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getConfigurationCompletedEventHandler(ByVal sender As Object, ByVal e As getConfigurationCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getCustomFieldsCompletedEventHandler(ByVal sender As Object, ByVal e As getCustomFieldsCompletedEventArgs)

''' <summary>
''' getDefaultRoleActors is the last delegate here. It follows the same pattern, sender As Object
''' plus its own operation-specific args type.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getDefaultRoleActorsCompletedEventHandler(ByVal sender As Object, ByVal e As getDefaultRoleActorsCompletedEventArgs)
