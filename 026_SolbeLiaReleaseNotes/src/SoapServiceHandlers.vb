<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getFavouriteFiltersCompletedEventHandler(ByVal sender As Object, ByVal e As getFavouriteFiltersCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getFieldsForActionCompletedEventHandler(ByVal sender As Object, ByVal e As getFieldsForActionCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getFieldsForEditCompletedEventHandler(ByVal sender As Object, ByVal e As getFieldsForEditCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getGroupCompletedEventHandler(ByVal sender As Object, ByVal e As getGroupCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssueCompletedEventHandler(ByVal sender As Object, ByVal e As getIssueCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssueByIdCompletedEventHandler(ByVal sender As Object, ByVal e As getIssueByIdCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssueCountForFilterCompletedEventHandler(ByVal sender As Object, ByVal e As getIssueCountForFilterCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssuesFromFilterCompletedEventHandler(ByVal sender As Object, ByVal e As getIssuesFromFilterCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssuesFromFilterWithLimitCompletedEventHandler(ByVal sender As Object, ByVal e As getIssuesFromFilterWithLimitCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssuesFromJqlSearchCompletedEventHandler(ByVal sender As Object, ByVal e As getIssuesFromJqlSearchCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssuesFromTextSearchCompletedEventHandler(ByVal sender As Object, ByVal e As getIssuesFromTextSearchCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssuesFromTextSearchWithLimitCompletedEventHandler(ByVal sender As Object, ByVal e As getIssuesFromTextSearchWithLimitCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssuesFromTextSearchWithProjectCompletedEventHandler(ByVal sender As Object, ByVal e As getIssuesFromTextSearchWithProjectCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssueTypesCompletedEventHandler(ByVal sender As Object, ByVal e As getIssueTypesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getIssueTypesForProjectCompletedEventHandler(ByVal sender As Object, ByVal e As getIssueTypesForProjectCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getNotificationSchemesCompletedEventHandler(ByVal sender As Object, ByVal e As getNotificationSchemesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getPermissionSchemesCompletedEventHandler(ByVal sender As Object, ByVal e As getPermissionSchemesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getPrioritiesCompletedEventHandler(ByVal sender As Object, ByVal e As getPrioritiesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectAvatarCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectAvatarCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectAvatarsCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectAvatarsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectByIdCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectByIdCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectByKeyCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectByKeyCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectRoleCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectRoleActorsCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectRoleActorsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectRolesCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectRolesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectsNoSchemesCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectsNoSchemesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getProjectWithSchemesByIdCompletedEventHandler(ByVal sender As Object, ByVal e As getProjectWithSchemesByIdCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getResolutionDateByIdCompletedEventHandler(ByVal sender As Object, ByVal e As getResolutionDateByIdCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getResolutionDateByKeyCompletedEventHandler(ByVal sender As Object, ByVal e As getResolutionDateByKeyCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getResolutionsCompletedEventHandler(ByVal sender As Object, ByVal e As getResolutionsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getSavedFiltersCompletedEventHandler(ByVal sender As Object, ByVal e As getSavedFiltersCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getSecurityLevelCompletedEventHandler(ByVal sender As Object, ByVal e As getSecurityLevelCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getSecurityLevelsCompletedEventHandler(ByVal sender As Object, ByVal e As getSecurityLevelsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getSecuritySchemesCompletedEventHandler(ByVal sender As Object, ByVal e As getSecuritySchemesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getServerInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getServerInfoCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getStatusesCompletedEventHandler(ByVal sender As Object, ByVal e As getStatusesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getSubTaskIssueTypesCompletedEventHandler(ByVal sender As Object, ByVal e As getSubTaskIssueTypesCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getSubTaskIssueTypesForProjectCompletedEventHandler(ByVal sender As Object, ByVal e As getSubTaskIssueTypesForProjectCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getUserCompletedEventHandler(ByVal sender As Object, ByVal e As getUserCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getVersionsCompletedEventHandler(ByVal sender As Object, ByVal e As getVersionsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub getWorklogsCompletedEventHandler(ByVal sender As Object, ByVal e As getWorklogsCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub hasPermissionToCreateWorklogCompletedEventHandler(ByVal sender As Object, ByVal e As hasPermissionToCreateWorklogCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub hasPermissionToDeleteWorklogCompletedEventHandler(ByVal sender As Object, ByVal e As hasPermissionToDeleteWorklogCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub hasPermissionToEditCommentCompletedEventHandler(ByVal sender As Object, ByVal e As hasPermissionToEditCommentCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub hasPermissionToUpdateWorklogCompletedEventHandler(ByVal sender As Object, ByVal e As hasPermissionToUpdateWorklogCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub isProjectRoleNameUniqueCompletedEventHandler(ByVal sender As Object, ByVal e As isProjectRoleNameUniqueCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub loginCompletedEventHandler(ByVal sender As Object, ByVal e As loginCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub logoutCompletedEventHandler(ByVal sender As Object, ByVal e As logoutCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub progressWorkflowActionCompletedEventHandler(ByVal sender As Object, ByVal e As progressWorkflowActionCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub refreshCustomFieldsCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub releaseVersionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub removeActorsFromProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub removeAllRoleActorsByNameAndTypeCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub removeAllRoleActorsByProjectCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub removeDefaultActorsFromProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub removeUserFromGroupCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub setNewProjectAvatarCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub setProjectAvatarCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateGroupCompletedEventHandler(ByVal sender As Object, ByVal e As updateGroupCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateIssueCompletedEventHandler(ByVal sender As Object, ByVal e As updateIssueCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateProjectCompletedEventHandler(ByVal sender As Object, ByVal e As updateProjectCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateProjectRoleCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateWorklogAndAutoAdjustRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateWorklogAndRetainRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

<System.CodeDom.Compiler.GeneratedCodeAttribute("wsdl", "2.0.50727.42")> _
Public Delegate Sub updateWorklogWithNewRemainingEstimateCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
