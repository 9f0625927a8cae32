Option Strict On
Option Explicit On


Namespace ObveVikService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="ActivityState", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityServic"& _ 
        "e.Interfaces")>  _
    Public Enum ActivityState
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        NotFound = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Pending = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        InProgress = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Completed = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Aborted = 4
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        Faulted = 5
        
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="CommandVariableType", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.Activit"& _ 
        "yService.Interfaces")>  _
    Public Enum CommandVariableType
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FileId = 0
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FolderId = 1
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FileName = 2
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FolderName = 3
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FolderPath = 4
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DestinationFolderId = 5
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DestinationParentFolderId = 6
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DestinationFolderPath = 7
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ParentFolderId = 8
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        TransitionId = 9
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        UserId = 10
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FilePath = 11
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DestinationStateName = 12
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        SourceStateId = 13
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DestinationstateId = 14
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        IsTopNode = 15
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ChildFileId = 16
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ParentFileId = 17
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DataCardId = 18
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ActiveConfigurationName = 19
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CardFlag = 20
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CardControlId = 21
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        ConfigurationName = 22
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        NetworkSharingLink = 23
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        CardButtonCommandString = 24
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        DestinationFilePath = 25
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        FileVersion = 26
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        OldName = 27
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        NewName = 28
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        LabelId = 29
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        LabelName = 30
        
        <System.Runtime.Serialization.EnumMemberAttribute()>  _
        IsRecursiveLabel = 31
        
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="ObveVikService.IWorkflowActivityService", CallbackContract:=GetType(IWorkflowActivityServiceCallback))>  _
    Public Interface IWorkflowActivityService
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/Ping", ReplyAction:="http://tempuri.org/IWorkflowActivityService/PingResponse")>  _
        Function Ping() As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/Ping", ReplyAction:="http://tempuri.org/IWorkflowActivityService/PingResponse")>  _
        Function PingAsync() As System.Threading.Tasks.Task(Of Boolean)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/RegisterListener", ReplyAction:="http://tempuri.org/IWorkflowActivityService/RegisterListenerResponse")>  _
        Function RegisterListener() As System.Guid
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/RegisterListener", ReplyAction:="http://tempuri.org/IWorkflowActivityService/RegisterListenerResponse")>  _
        Function RegisterListenerAsync() As System.Threading.Tasks.Task(Of System.Guid)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/UnregisterListener", ReplyAction:="http://tempuri.org/IWorkflowActivityService/UnregisterListenerResponse")>  _
        Function UnregisterListener(ByVal id As System.Guid) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/UnregisterListener", ReplyAction:="http://tempuri.org/IWorkflowActivityService/UnregisterListenerResponse")>  _
        Function UnregisterListenerAsync(ByVal id As System.Guid) As System.Threading.Tasks.Task(Of Boolean)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/LoadProfile", ReplyAction:="http://tempuri.org/IWorkflowActivityService/LoadProfileResponse")>  _
        Function LoadProfile(ByVal profilePath As String) As Profile
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/LoadProfile", ReplyAction:="http://tempuri.org/IWorkflowActivityService/LoadProfileResponse")>  _
        Function LoadProfileAsync(ByVal profilePath As String) As System.Threading.Tasks.Task(Of Profile)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueActivity", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueActivityResponse")>  _
        Function EnqueueActivity(ByVal profilePath As String, ByVal activityRef As String, ByVal args As System.Collections.Generic.Dictionary(Of String, String)) As ActivityTask
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueActivity", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueActivityResponse")>  _
        Function EnqueueActivityAsync(ByVal profilePath As String, ByVal activityRef As String, ByVal args As System.Collections.Generic.Dictionary(Of String, String)) As System.Threading.Tasks.Task(Of ActivityTask)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/AbortActivity", ReplyAction:="http://tempuri.org/IWorkflowActivityService/AbortActivityResponse")>  _
        Function AbortActivity(ByVal taskId As System.Guid) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/AbortActivity", ReplyAction:="http://tempuri.org/IWorkflowActivityService/AbortActivityResponse")>  _
        Function AbortActivityAsync(ByVal taskId As System.Guid) As System.Threading.Tasks.Task(Of Boolean)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/DeleteActivity", ReplyAction:="http://tempuri.org/IWorkflowActivityService/DeleteActivityResponse")>  _
        Function DeleteActivity(ByVal activityId As System.Guid) As Boolean
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/DeleteActivity", ReplyAction:="http://tempuri.org/IWorkflowActivityService/DeleteActivityResponse")>  _
        Function DeleteActivityAsync(ByVal activityId As System.Guid) As System.Threading.Tasks.Task(Of Boolean)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/GetTasks", ReplyAction:="http://tempuri.org/IWorkflowActivityService/GetTasksResponse")>  _
        Function GetTasks() As ActivityTask()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/GetTasks", ReplyAction:="http://tempuri.org/IWorkflowActivityService/GetTasksResponse")>  _
        Function GetTasksAsync() As System.Threading.Tasks.Task(Of ActivityTask())
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/GetTaskState", ReplyAction:="http://tempuri.org/IWorkflowActivityService/GetTaskStateResponse")>  _
        Function GetTaskState(ByVal taskId As System.Guid) As ActivityState
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/GetTaskState", ReplyAction:="http://tempuri.org/IWorkflowActivityService/GetTaskStateResponse")>  _
        Function GetTaskStateAsync(ByVal taskId As System.Guid) As System.Threading.Tasks.Task(Of ActivityState)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueHook", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueHookResponse")>  _
        Function EnqueueHook(ByVal profilePath As String, ByVal hookId As String, ByVal data() As CommandData) As ActivityTask
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueHook", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueHookResponse")>  _
        Function EnqueueHookAsync(ByVal profilePath As String, ByVal hookId As String, ByVal data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueCommand", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueCommandResponse")>  _
        Function EnqueueCommand(ByVal profilePath As String, ByVal commandId As String, ByVal data() As CommandData) As ActivityTask
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueCommand", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueCommandResponse")>  _
        Function EnqueueCommandAsync(ByVal profilePath As String, ByVal commandId As String, ByVal data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskLaunch", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskLaunchResponse")>  _
        Function EnqueueTaskLaunch(ByVal profilePath As String, ByVal taskId As String, ByVal data() As CommandData) As ActivityTask
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskLaunch", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskLaunchResponse")>  _
        Function EnqueueTaskLaunchAsync(ByVal profilePath As String, ByVal taskId As String, ByVal data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskRun", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskRunResponse")>  _
        Function EnqueueTaskRun(ByVal profilePath As String, ByVal taskId As String, ByVal data() As CommandData, ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As ActivityTask
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskRun", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueTaskRunResponse")>  _
        Function EnqueueTaskRunAsync(ByVal profilePath As String, ByVal taskId As String, ByVal data() As CommandData, ByVal variables As System.Collections.Generic.Dictionary(Of String, String)) As System.Threading.Tasks.Task(Of ActivityTask)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueCardButton", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueCardButtonResponse")>  _
        Function EnqueueCardButton(ByVal profilePath As String, ByVal commandId As String, ByVal data() As CommandData) As ActivityTask
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/EnqueueCardButton", ReplyAction:="http://tempuri.org/IWorkflowActivityService/EnqueueCardButtonResponse")>  _
        Function EnqueueCardButtonAsync(ByVal profilePath As String, ByVal commandId As String, ByVal data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask)
    End Interface
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface IWorkflowActivityServiceCallback
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/OnActivityStarted", ReplyAction:="http://tempuri.org/IWorkflowActivityService/OnActivityStartedResponse")>  _
        Sub OnActivityStarted(ByVal id As System.Guid)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/OnActivityProgress", ReplyAction:="http://tempuri.org/IWorkflowActivityService/OnActivityProgressResponse")>  _
        Sub OnActivityProgress(ByVal id As System.Guid, ByVal message As String)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/OnActivityCompleted", ReplyAction:="http://tempuri.org/IWorkflowActivityService/OnActivityCompletedResponse")>  _
        Sub OnActivityCompleted(ByVal id As System.Guid, ByVal isMarkedAsCancelled As Boolean, ByVal message As String, ByVal taskVariables As System.Collections.Generic.Dictionary(Of String, String))
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/OnActivityAborted", ReplyAction:="http://tempuri.org/IWorkflowActivityService/OnActivityAbortedResponse")>  _
        Sub OnActivityAborted(ByVal id As System.Guid)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWorkflowActivityService/OnActivityException", ReplyAction:="http://tempuri.org/IWorkflowActivityService/OnActivityExceptionResponse")>  _
        Sub OnActivityException(ByVal id As System.Guid, ByVal exceptionMessage As String)
    End Interface
    
End Namespace
