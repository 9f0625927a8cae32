' Defines the data contracts exchanged with a workflow activity service and a duplex client that
' forwards each operation to its channel. A caller enqueues work through one of the Enqueue
' methods and gets back an ActivityTask, whose Id is then the handle for GetTaskState,
' AbortActivity and similar calls. CommandData carries an array of typed CommandVariable values as
' the payload of the hook, command, task and card-button requests. Each contract keeps elements it
' does not recognise in ExtensionData, so an object read from the service and sent back loses none
' of them. A setter raises PropertyChanged only when its comparison finds a different value. The
' client's base is duplex, so every constructor needs an InstanceContext for the callback object
' that receives the service's calls.
Namespace ObveVikService

    ''' <summary>
    ''' A task record as returned by the Enqueue methods and GetTasks. The contract name and
    ''' namespace must match the service's, or the data-contract serializer will not map the
    ''' incoming elements onto these members.
    ''' </summary>
    <System.Serializable(),
     System.Diagnostics.DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContract(Name:="ActivityTask", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces")>
    Public Class ActivityTask
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        ''' <summary>
        ''' Excluded from [Serializable] runtime serialization. The data-contract serializer fills
        ''' it through ExtensionData with elements that match no DataMember, and writes them out
        ''' again when the object is serialized.
        ''' </summary>
        <System.NonSerialized()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        ''' <summary>
        ''' OptionalField lets runtime deserialization of a stream that lacks this field still
        ''' succeed. The field is then left at its default, Nothing for the strings and the
        ''' dictionary.
        ''' </summary>
        <System.Runtime.Serialization.OptionalField()>
        Private ActivityRefField As String

        <System.Runtime.Serialization.OptionalField()>
        Private ArgumentsField As System.Collections.Generic.Dictionary(Of String, String)

        ''' <summary>
        ''' Stays Guid.Empty when no value was received or assigned.
        ''' </summary>
        <System.Runtime.Serialization.OptionalField()>
        Private IdField As System.Guid

        <System.Runtime.Serialization.OptionalField()>
        Private ProfileIdField As System.Guid

        <System.Runtime.Serialization.OptionalField()>
        Private ProfilePathField As String

        ''' <summary>
        ''' Holds the default value of ActivityState until the service supplies one.
        ''' </summary>
        <System.Runtime.Serialization.OptionalField()>
        Private StateField As ActivityState

        ''' <summary>
        ''' Required by IExtensibleDataObject. The setter raises no PropertyChanged because this
        ''' value is only round-trip storage for the serializer.
        ''' </summary>
        Public Property ExtensionData As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property ActivityRef As String
            Get
                Return Me.ActivityRefField
            End Get
            Set(value As String)
                ' For strings this compares references, not content. Assigning an equal string
                ' held in a different instance still raises PropertyChanged, while assigning
                ' Nothing over Nothing raises nothing.
                If Not Object.ReferenceEquals(Me.ActivityRefField, value) Then
                    Me.ActivityRefField = value
                    Me.RaisePropertyChanged("ActivityRef")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property Arguments As System.Collections.Generic.Dictionary(Of String, String)
            Get
                Return Me.ArgumentsField
            End Get
            Set(value As System.Collections.Generic.Dictionary(Of String, String))
                ' The dictionary is compared by reference. Adding or removing entries in the
                ' existing dictionary raises no event; only assigning another instance does.
                If Not Object.ReferenceEquals(Me.ArgumentsField, value) Then
                    Me.ArgumentsField = value
                    Me.RaisePropertyChanged("Arguments")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property Id As System.Guid
            Get
                Return Me.IdField
            End Get
            Set(value As System.Guid)
                ' Guid.Equals compares by value, so assigning the same Guid again raises no event.
                If Not Me.IdField.Equals(value) Then
                    Me.IdField = value
                    Me.RaisePropertyChanged("Id")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property ProfileId As System.Guid
            Get
                Return Me.ProfileIdField
            End Get
            Set(value As System.Guid)
                If Not Me.ProfileIdField.Equals(value) Then
                    Me.ProfileIdField = value
                    Me.RaisePropertyChanged("ProfileId")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property ProfilePath As String
            Get
                Return Me.ProfilePathField
            End Get
            Set(value As String)
                ' Same reference test as ActivityRef: the event fires for a different string
                ' instance even when its text is identical.
                If Not Object.ReferenceEquals(Me.ProfilePathField, value) Then
                    Me.ProfilePathField = value
                    Me.RaisePropertyChanged("ProfilePath")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property State As ActivityState
            Get
                Return Me.StateField
            End Get
            Set(value As ActivityState)
                ' Equals compares by value, so re-assigning the current state raises nothing and a
                ' real change raises "State" once.
                If Not Me.StateField.Equals(value) Then
                    Me.StateField = value
                    Me.RaisePropertyChanged("State")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Raised synchronously on the thread that runs the setter, including while the serializer
        ''' fills the properties during deserialization.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' RaiseEvent does nothing when no handler is attached. The name passed in must be the
        ''' exact property name, or listeners that filter by name will miss the change.
        ''' </summary>
        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Payload for the hook, command, task and card-button requests, which pass it as an array of
    ''' these objects.
    ''' </summary>
    <System.Serializable(),
     System.Diagnostics.DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContract(Name:="CommandData", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces")>
    Public Class CommandData
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerialized()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalField()>
        Private VariablesField() As CommandVariable

        Public Property ExtensionData As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property Variables As CommandVariable()
            Get
                Return Me.VariablesField
            End Get
            Set(value As CommandVariable())
                ' Reference comparison: replacing one element inside the current array raises no
                ' event, only assigning a new array does.
                If Not Object.ReferenceEquals(Me.VariablesField, value) Then
                    Me.VariablesField = value
                    Me.RaisePropertyChanged("Variables")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' A single typed value inside CommandData; Type says how the Value string is meant to be read.
    ''' </summary>
    <System.Serializable(),
     System.Diagnostics.DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContract(Name:="CommandVariable", [Namespace]:="http://schemas.datacontract.org/2004/07/SolbeLia.ObveVik.ActivityService.Interfaces")>
    Public Class CommandVariable
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged

        <System.NonSerialized()>
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject

        <System.Runtime.Serialization.OptionalField()>
        Private TypeField As CommandVariableType

        ''' <summary>
        ''' Kept as a string whatever Type holds; converting it is left to whoever reads it.
        ''' </summary>
        <System.Runtime.Serialization.OptionalField()>
        Private ValueField As String

        Public Property ExtensionData As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set(value As System.Runtime.Serialization.ExtensionDataObject)
                Me.extensionDataField = value
            End Set
        End Property

        ''' <summary>
        ''' Brackets are needed because Type is a keyword in Visual Basic. The event still reports
        ''' the plain name "Type".
        ''' </summary>
        <System.Runtime.Serialization.DataMember()>
        Public Property [Type] As CommandVariableType
            Get
                Return Me.TypeField
            End Get
            Set(value As CommandVariableType)
                ' Compared by value through Equals, so setting the same type again raises nothing.
                If Not Me.TypeField.Equals(value) Then
                    Me.TypeField = value
                    Me.RaisePropertyChanged("Type")
                End If
            End Set
        End Property

        <System.Runtime.Serialization.DataMember()>
        Public Property Value As String
            Get
                Return Me.ValueField
            End Get
            Set(value As String)
                ' Reference test as in the other string properties: an equal string held in
                ' another instance still raises "Value".
                If Not Object.ReferenceEquals(Me.ValueField, value) Then
                    Me.ValueField = value
                    Me.RaisePropertyChanged("Value")
                End If
            End Set
        End Property

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

        Protected Sub RaisePropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    ''' <summary>
    ''' Client proxy in which each method hands its arguments unchanged to the base's Channel and
    ''' returns that call's result. The base creates the channel on first use, so a faulted channel
    ''' or a timeout surfaces as an exception from these methods.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough(),
     System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")>
    Public Class WorkflowActivityServiceClient
        Inherits System.ServiceModel.DuplexClientBase(Of IWorkflowActivityService)
        Implements IWorkflowActivityService

        ''' <summary>
        ''' The callback instance wraps the object that receives the service's callbacks; this
        ''' overload takes its endpoint from the application's configuration.
        ''' </summary>
        Public Sub New(callbackInstance As System.ServiceModel.InstanceContext)
            MyBase.New(callbackInstance)
        End Sub

        ''' <summary>
        ''' Picks a named endpoint element from configuration, so the name must exist there or
        ''' construction throws.
        ''' </summary>
        Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, endpointConfigurationName As String)
            MyBase.New(callbackInstance, endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Uses the named configuration endpoint but overrides its address with the given string.
        ''' </summary>
        Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, endpointConfigurationName As String, remoteAddress As String)
            MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        End Sub

        Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, endpointConfigurationName As String, remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration: the binding and address are given in code.
        ''' </summary>
        Public Sub New(callbackInstance As System.ServiceModel.InstanceContext, binding As System.ServiceModel.Channels.Binding, remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(callbackInstance, binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Returns the service's answer as is; connection failures arrive as exceptions rather than
        ''' False.
        ''' </summary>
        Public Function Ping() As Boolean Implements IWorkflowActivityService.Ping
            Return MyBase.Channel.Ping()
        End Function

        ''' <summary>
        ''' Each Async variant returns the channel's Task directly without awaiting it, so its
        ''' result or fault is seen only by whoever awaits it.
        ''' </summary>
        Public Function PingAsync() As System.Threading.Tasks.Task(Of Boolean) Implements IWorkflowActivityService.PingAsync
            Return MyBase.Channel.PingAsync()
        End Function

        ''' <summary>
        ''' The returned Guid identifies this client as a listener and is the value to pass to
        ''' UnregisterListener later.
        ''' </summary>
        Public Function RegisterListener() As System.Guid Implements IWorkflowActivityService.RegisterListener
            Return MyBase.Channel.RegisterListener()
        End Function

        Public Function RegisterListenerAsync() As System.Threading.Tasks.Task(Of System.Guid) Implements IWorkflowActivityService.RegisterListenerAsync
            Return MyBase.Channel.RegisterListenerAsync()
        End Function

        ''' <summary>
        ''' The Boolean comes straight from the service; what False means is decided there.
        ''' </summary>
        Public Function UnregisterListener(id As System.Guid) As Boolean Implements IWorkflowActivityService.UnregisterListener
            Return MyBase.Channel.UnregisterListener(id)
        End Function

        Public Function UnregisterListenerAsync(id As System.Guid) As System.Threading.Tasks.Task(Of Boolean) Implements IWorkflowActivityService.UnregisterListenerAsync
            Return MyBase.Channel.UnregisterListenerAsync(id)
        End Function

        ''' <summary>
        ''' The path string is passed through unchanged; the service resolves it.
        ''' </summary>
        Public Function LoadProfile(profilePath As String) As Profile Implements IWorkflowActivityService.LoadProfile
            Return MyBase.Channel.LoadProfile(profilePath)
        End Function

        Public Function LoadProfileAsync(profilePath As String) As System.Threading.Tasks.Task(Of Profile) Implements IWorkflowActivityService.LoadProfileAsync
            Return MyBase.Channel.LoadProfileAsync(profilePath)
        End Function

        ''' <summary>
        ''' The returned task's Id is the handle for AbortActivity, DeleteActivity and GetTaskState.
        ''' The arguments dictionary is serialized and sent as is, so changes made to it afterwards
        ''' do not reach the service.
        ''' </summary>
        Public Function EnqueueActivity(profilePath As String, activityRef As String, args As System.Collections.Generic.Dictionary(Of String, String)) As ActivityTask Implements IWorkflowActivityService.EnqueueActivity
            Return MyBase.Channel.EnqueueActivity(profilePath, activityRef, args)
        End Function

        Public Function EnqueueActivityAsync(profilePath As String, activityRef As String, args As System.Collections.Generic.Dictionary(Of String, String)) As System.Threading.Tasks.Task(Of ActivityTask) Implements IWorkflowActivityService.EnqueueActivityAsync
            Return MyBase.Channel.EnqueueActivityAsync(profilePath, activityRef, args)
        End Function

        ''' <summary>
        ''' Takes the Id of an ActivityTask returned by one of the Enqueue methods.
        ''' </summary>
        Public Function AbortActivity(taskId As System.Guid) As Boolean Implements IWorkflowActivityService.AbortActivity
            Return MyBase.Channel.AbortActivity(taskId)
        End Function

        Public Function AbortActivityAsync(taskId As System.Guid) As System.Threading.Tasks.Task(Of Boolean) Implements IWorkflowActivityService.AbortActivityAsync
            Return MyBase.Channel.AbortActivityAsync(taskId)
        End Function

        ''' <summary>
        ''' Takes an activity id, also a Guid; nothing here checks which kind of id the caller
        ''' passes.
        ''' </summary>
        Public Function DeleteActivity(activityId As System.Guid) As Boolean Implements IWorkflowActivityService.DeleteActivity
            Return MyBase.Channel.DeleteActivity(activityId)
        End Function

        Public Function DeleteActivityAsync(activityId As System.Guid) As System.Threading.Tasks.Task(Of Boolean) Implements IWorkflowActivityService.DeleteActivityAsync
            Return MyBase.Channel.DeleteActivityAsync(activityId)
        End Function

        ''' <summary>
        ''' Returns an array built from the service's reply; changing it does not change the
        ''' service's state.
        ''' </summary>
        Public Function GetTasks() As ActivityTask() Implements IWorkflowActivityService.GetTasks
            Return MyBase.Channel.GetTasks()
        End Function

        Public Function GetTasksAsync() As System.Threading.Tasks.Task(Of ActivityTask()) Implements IWorkflowActivityService.GetTasksAsync
            Return MyBase.Channel.GetTasksAsync()
        End Function

        ''' <summary>
        ''' Returns a single state snapshot, so a caller that waits for completion must call it
        ''' again or rely on the callback.
        ''' </summary>
        Public Function GetTaskState(taskId As System.Guid) As ActivityState Implements IWorkflowActivityService.GetTaskState
            Return MyBase.Channel.GetTaskState(taskId)
        End Function

        Public Function GetTaskStateAsync(taskId As System.Guid) As System.Threading.Tasks.Task(Of ActivityState) Implements IWorkflowActivityService.GetTaskStateAsync
            Return MyBase.Channel.GetTaskStateAsync(taskId)
        End Function

        ''' <summary>
        ''' EnqueueHook, EnqueueCommand, EnqueueTaskLaunch and EnqueueCardButton all take a profile
        ''' path, an id string and a CommandData array. A lambda such as (p, i, d, s) =&gt;
        ''' s.EnqueueCommand(p, i, d) therefore fits the request delegate of ServiceRequestHelper.
        ''' </summary>
        Public Function EnqueueHook(profilePath As String, hookId As String, data() As CommandData) As ActivityTask Implements IWorkflowActivityService.EnqueueHook
            Return MyBase.Channel.EnqueueHook(profilePath, hookId, data)
        End Function

        Public Function EnqueueHookAsync(profilePath As String, hookId As String, data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask) Implements IWorkflowActivityService.EnqueueHookAsync
            Return MyBase.Channel.EnqueueHookAsync(profilePath, hookId, data)
        End Function

        Public Function EnqueueCommand(profilePath As String, commandId As String, data() As CommandData) As ActivityTask Implements IWorkflowActivityService.EnqueueCommand
            Return MyBase.Channel.EnqueueCommand(profilePath, commandId, data)
        End Function

        Public Function EnqueueCommandAsync(profilePath As String, commandId As String, data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask) Implements IWorkflowActivityService.EnqueueCommandAsync
            Return MyBase.Channel.EnqueueCommandAsync(profilePath, commandId, data)
        End Function

        ''' <summary>
        ''' The id here is a string naming the task, unlike the Guid taskId that AbortActivity and
        ''' GetTaskState take.
        ''' </summary>
        Public Function EnqueueTaskLaunch(profilePath As String, taskId As String, data() As CommandData) As ActivityTask Implements IWorkflowActivityService.EnqueueTaskLaunch
            Return MyBase.Channel.EnqueueTaskLaunch(profilePath, taskId, data)
        End Function

        Public Function EnqueueTaskLaunchAsync(profilePath As String, taskId As String, data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask) Implements IWorkflowActivityService.EnqueueTaskLaunchAsync
            Return MyBase.Channel.EnqueueTaskLaunchAsync(profilePath, taskId, data)
        End Function

        ''' <summary>
        ''' Also takes a variables dictionary, so it fits the three-argument request shape only
        ''' through a lambda that captures that dictionary.
        ''' </summary>
        Public Function EnqueueTaskRun(profilePath As String, taskId As String, data() As CommandData, variables As System.Collections.Generic.Dictionary(Of String, String)) As ActivityTask Implements IWorkflowActivityService.EnqueueTaskRun
            Return MyBase.Channel.EnqueueTaskRun(profilePath, taskId, data, variables)
        End Function

        Public Function EnqueueTaskRunAsync(profilePath As String, taskId As String, data() As CommandData, variables As System.Collections.Generic.Dictionary(Of String, String)) As System.Threading.Tasks.Task(Of ActivityTask) Implements IWorkflowActivityService.EnqueueTaskRunAsync
            Return MyBase.Channel.EnqueueTaskRunAsync(profilePath, taskId, data, variables)
        End Function

        ''' <summary>
        ''' The id parameter is named commandId, as in EnqueueCommand; the service decides how it is
        ''' interpreted.
        ''' </summary>
        Public Function EnqueueCardButton(profilePath As String, commandId As String, data() As CommandData) As ActivityTask Implements IWorkflowActivityService.EnqueueCardButton
            Return MyBase.Channel.EnqueueCardButton(profilePath, commandId, data)
        End Function

        Public Function EnqueueCardButtonAsync(profilePath As String, commandId As String, data() As CommandData) As System.Threading.Tasks.Task(Of ActivityTask) Implements IWorkflowActivityService.EnqueueCardButtonAsync
            Return MyBase.Channel.EnqueueCardButtonAsync(profilePath, commandId, data)
        End Function
    End Class
End Namespace
