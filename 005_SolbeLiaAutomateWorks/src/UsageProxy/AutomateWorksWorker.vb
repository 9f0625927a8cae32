' Wraps one shared SolbeLia UsageRecorder so callers report usage by calling typed methods instead
' of passing id strings. BeginSession and EndSession pass session start and end to that recorder,
' and every nested class reports through the same instance. Each nested class stands for one
' state. Constructing it enters the state with a fixed id and an optional message, and disposing
' it, typically at the end of a Using block, disposes the handle the recorder returned. Its shared
' methods record one-off events with fixed ids and need no instance, so they can be called whether
' or not a state object exists.
#Region " Imports "

Imports SolbeLia.Library

#End Region 'Imports

Namespace UsageProxy
Public Class AutomateWorksWorker
#Region " Shared Members "

 ''' <summary>
 ''' Created once when the type is first used and never reassigned in this code, so sessions, states
 ''' and events from every nested class go to the same recorder instance.
 ''' </summary>
 Private Shared _usageRecorder As New SolbeLia.Library.UsageRecorder

 ''' <summary>
 ''' Exposes the shared recorder itself, letting callers reach UsageRecorder members that this
 ''' wrapper does not forward.
 ''' </summary>
 Public Shared ReadOnly Property UsageRecorder() As SolbeLia.Library.UsageRecorder
  Get
   Return _usageRecorder
  End Get
 End Property

 Public Shared Sub BeginSession(ByVal entryPoint As String, ByVal version As Version, ByVal hostName As String, ByVal hostVersion As String)
  _usageRecorder.BeginSession("<usage-application-id>", entryPoint, version.ToString(), hostName, hostVersion)
 End Sub

 ''' <summary>
 ''' Ends the session on the same shared recorder that BeginSession used; this wrapper keeps no
 ''' session flag of its own, so it does not check that BeginSession came first.
 ''' </summary>
 Public Shared Sub EndSession()
  _usageRecorder.EndSession()
 End Sub

 ''' <summary>
 ''' The state is entered in the constructor and its handle is disposed in Dispose, so a Using block
 ''' around the measured work makes the state span exactly that work.
 ''' </summary>
 Public Class RunWorker
  Implements IDisposable
#Region " Members "

  ''' <summary>
  ''' Handle returned by EnterState for this object's state; Dispose forwards to it, so it lives as
  ''' long as this object.
  ''' </summary>
  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  ''' <summary>
  ''' Enters the state with no message; the id string is the same one the message overload uses, so
  ''' both constructors report the same state.
  ''' </summary>
  Public Sub New()
   _state = _usageRecorder.EnterState("e5ad94d2-548b-4257-9d3e-47aa0cda6aac", Nothing)
  End Sub

  ''' <summary>
  ''' Enters the same state as the parameterless constructor but attaches the given message.
  ''' </summary>
  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("e5ad94d2-548b-4257-9d3e-47aa0cda6aac", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  ''' <summary>
  ''' Stop is bracketed because it is a VB keyword; it only records an event and cannot touch any
  ''' instance's state handle, which only Dispose releases.
  ''' </summary>
  Public Shared Sub [Stop]()
   _usageRecorder.RecordEvent("a0f127a0-ede8-45c9-8493-904ab922e4d8")
  End Sub

  ''' <summary>
  ''' Records the same event id as the parameterless Stop, adding the message.
  ''' </summary>
  Public Shared Sub [Stop](ByVal message As String)
   _usageRecorder.RecordEvent("a0f127a0-ede8-45c9-8493-904ab922e4d8", message)
  End Sub

  ''' <summary>
  ''' Start is bracketed like Stop; being shared, it can record its event before any RunWorker is
  ''' constructed or after one is disposed.
  ''' </summary>
  Public Shared Sub [Start]()
   _usageRecorder.RecordEvent("90331653-596d-4713-8615-14a6d0b59db6")
  End Sub

  Public Shared Sub [Start](ByVal message As String)
   _usageRecorder.RecordEvent("90331653-596d-4713-8615-14a6d0b59db6", message)
  End Sub

  ''' <summary>
  ''' Uses an id distinct from the ActivateHomeMode methods of the other nested classes, so the same
  ''' action reported from different classes stays distinguishable.
  ''' </summary>
  Public Shared Sub ActivateHomeMode()
   _usageRecorder.RecordEvent("9ebe27de-2b11-4db6-bd48-982741cf3b0c")
  End Sub

  Public Shared Sub ActivateHomeMode(ByVal message As String)
   _usageRecorder.RecordEvent("9ebe27de-2b11-4db6-bd48-982741cf3b0c", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Private, so it is reachable only through the IDisposable interface, such as the end of a Using
  ''' block or a cast; it passes disposal to the state handle and does nothing else.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'RunWorker

 ''' <summary>
 ''' RunningJob follows the same pattern with its own state id; nothing ties its outcome events to a
 ''' live instance, so which outcome is reported is up to the caller.
 ''' </summary>
 Public Class RunningJob
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("3461d8a7-acd5-4236-9d8f-05247783c928", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("3461d8a7-acd5-4236-9d8f-05247783c928", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  Public Shared Sub Started()
   _usageRecorder.RecordEvent("914cdaae-9c74-4cb5-8b8b-8a6511faa497")
  End Sub

  Public Shared Sub Started(ByVal message As String)
   _usageRecorder.RecordEvent("914cdaae-9c74-4cb5-8b8b-8a6511faa497", message)
  End Sub

  Public Shared Sub Completed()
   _usageRecorder.RecordEvent("65430dfb-3578-42f7-af4a-e780d71eb0f4")
  End Sub

  Public Shared Sub Completed(ByVal message As String)
   _usageRecorder.RecordEvent("65430dfb-3578-42f7-af4a-e780d71eb0f4", message)
  End Sub

  ''' <summary>
  ''' Failed here and ExecutingCommand.Failed use different ids, so a failed job and a failed
  ''' command are recorded as different events.
  ''' </summary>
  Public Shared Sub Failed()
   _usageRecorder.RecordEvent("b6411689-e36e-427a-9973-b4461c231c45")
  End Sub

  Public Shared Sub Failed(ByVal message As String)
   _usageRecorder.RecordEvent("b6411689-e36e-427a-9973-b4461c231c45", message)
  End Sub

  Public Shared Sub Cancelled()
   _usageRecorder.RecordEvent("b30118d4-cd93-4817-89b5-7a785beb9f05")
  End Sub

  Public Shared Sub Cancelled(ByVal message As String)
   _usageRecorder.RecordEvent("b30118d4-cd93-4817-89b5-7a785beb9f05", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Disposing a RunningJob disposes only its own state handle; the shared recorder and its session
  ''' are left as they are.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'RunningJob

 ''' <summary>
 ''' Login has the same state wrapper shape, with three events each carrying its own id.
 ''' </summary>
 Public Class Login
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("de3ec9b6-bac8-4632-a6f9-c1b74f32de2a", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("de3ec9b6-bac8-4632-a6f9-c1b74f32de2a", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  ''' <summary>
  ''' Records this event under its own id, optionally with a message, like every shared method in
  ''' this class.
  ''' </summary>
  Public Shared Sub lp()
   _usageRecorder.RecordEvent("c6437779-967a-408c-ae1b-272a792a1f11")
  End Sub

  Public Shared Sub lp(ByVal message As String)
   _usageRecorder.RecordEvent("c6437779-967a-408c-ae1b-272a792a1f11", message)
  End Sub

  Public Shared Sub Cancel()
   _usageRecorder.RecordEvent("3ac18717-a865-4836-8585-38b0087c6fd1")
  End Sub

  Public Shared Sub Cancel(ByVal message As String)
   _usageRecorder.RecordEvent("3ac18717-a865-4836-8585-38b0087c6fd1", message)
  End Sub

  Public Shared Sub LoginFailed()
   _usageRecorder.RecordEvent("f29f3f7b-10aa-42cb-8189-491360747b0e")
  End Sub

  Public Shared Sub LoginFailed(ByVal message As String)
   _usageRecorder.RecordEvent("f29f3f7b-10aa-42cb-8189-491360747b0e", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Disposes the Login state handle; inside a Using block this runs even if the login code throws.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'Login

 ''' <summary>
 ''' ExecutingCommand wraps one state and five events; nothing here enforces an order among the
 ''' events, so callers decide the sequence that gets recorded.
 ''' </summary>
 Public Class ExecutingCommand
  Implements IDisposable
#Region " Members "

  ''' <summary>
  ''' Set once in whichever constructor runs and not reassigned afterwards.
  ''' </summary>
  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("00f49b56-6eb8-4898-87c5-87bb01eb4b68", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("00f49b56-6eb8-4898-87c5-87bb01eb4b68", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  Public Shared Sub CommandInfoCreated()
   _usageRecorder.RecordEvent("196a9e42-7aae-4c84-ab51-222d6d66583f")
  End Sub

  Public Shared Sub CommandInfoCreated(ByVal message As String)
   _usageRecorder.RecordEvent("196a9e42-7aae-4c84-ab51-222d6d66583f", message)
  End Sub

  Public Shared Sub CommandCreated()
   _usageRecorder.RecordEvent("fc644699-1291-41be-b53f-e5bde60d2685")
  End Sub

  Public Shared Sub CommandCreated(ByVal message As String)
   _usageRecorder.RecordEvent("fc644699-1291-41be-b53f-e5bde60d2685", message)
  End Sub

  ''' <summary>
  ''' StartedExecuting and CompletedExecuting are separate one-off events, not a state; to report a
  ''' span, hold an ExecutingCommand instance instead.
  ''' </summary>
  Public Shared Sub StartedExecuting()
   _usageRecorder.RecordEvent("ae8622f5-4399-4185-92b1-585832ce3b7d")
  End Sub

  Public Shared Sub StartedExecuting(ByVal message As String)
   _usageRecorder.RecordEvent("ae8622f5-4399-4185-92b1-585832ce3b7d", message)
  End Sub

  Public Shared Sub CompletedExecuting()
   _usageRecorder.RecordEvent("ea097ce1-2a3b-4920-9c28-1ebb1cf2c4f7")
  End Sub

  Public Shared Sub CompletedExecuting(ByVal message As String)
   _usageRecorder.RecordEvent("ea097ce1-2a3b-4920-9c28-1ebb1cf2c4f7", message)
  End Sub

  Public Shared Sub Failed()
   _usageRecorder.RecordEvent("865623b0-fee2-4d9d-bd55-75cfa5ffd233")
  End Sub

  Public Shared Sub Failed(ByVal message As String)
   _usageRecorder.RecordEvent("865623b0-fee2-4d9d-bd55-75cfa5ffd233", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Releases this object's hold on the handle EnterState returned in the constructor.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'ExecutingCommand

 ''' <summary>
 ''' SetupConfigurators has the largest set of events in this file, eight, all recorded through the
 ''' shared recorder and none touching the instance's state handle.
 ''' </summary>
 Public Class SetupConfigurators
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("f841b47f-7ece-4653-bc0f-a7a00a023c41", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("f841b47f-7ece-4653-bc0f-a7a00a023c41", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  ''' <summary>
  ''' Apply and Close here use ids different from the same-named methods of SetupWorker and
  ''' EditConfigurator, so callers must pick the class that matches the context.
  ''' </summary>
  Public Shared Sub Apply()
   _usageRecorder.RecordEvent("72b2a815-d1b0-49f0-b12c-7a93693d3225")
  End Sub

  Public Shared Sub Apply(ByVal message As String)
   _usageRecorder.RecordEvent("72b2a815-d1b0-49f0-b12c-7a93693d3225", message)
  End Sub

  Public Shared Sub Close()
   _usageRecorder.RecordEvent("1b926d77-ec93-430e-842e-6ed1471b6d50")
  End Sub

  Public Shared Sub Close(ByVal message As String)
   _usageRecorder.RecordEvent("1b926d77-ec93-430e-842e-6ed1471b6d50", message)
  End Sub

  Public Shared Sub Edit()
   _usageRecorder.RecordEvent("5fb4dc7b-1854-45b7-9343-935a24e16389")
  End Sub

  Public Shared Sub Edit(ByVal message As String)
   _usageRecorder.RecordEvent("5fb4dc7b-1854-45b7-9343-935a24e16389", message)
  End Sub

  Public Shared Sub BrowseForRootDirectory()
   _usageRecorder.RecordEvent("976a6210-4727-4bef-af5b-0be905c66f3b")
  End Sub

  Public Shared Sub BrowseForRootDirectory(ByVal message As String)
   _usageRecorder.RecordEvent("976a6210-4727-4bef-af5b-0be905c66f3b", message)
  End Sub

  Public Shared Sub OpenWorkerRootLocation()
   _usageRecorder.RecordEvent("2d74d80a-63f0-476a-a01a-5ea7c1c552b0")
  End Sub

  Public Shared Sub OpenWorkerRootLocation(ByVal message As String)
   _usageRecorder.RecordEvent("2d74d80a-63f0-476a-a01a-5ea7c1c552b0", message)
  End Sub

  ''' <summary>
  ''' As with every pair here, the message overload only adds text; the event id is identical, so
  ''' both report the same event.
  ''' </summary>
  Public Shared Sub OpenConfiguratorInExcel()
   _usageRecorder.RecordEvent("f42799c5-b5ec-418e-a0a6-8b0b55cc7571")
  End Sub

  Public Shared Sub OpenConfiguratorInExcel(ByVal message As String)
   _usageRecorder.RecordEvent("f42799c5-b5ec-418e-a0a6-8b0b55cc7571", message)
  End Sub

  Public Shared Sub OpenConfiguratorLocation()
   _usageRecorder.RecordEvent("4bbfce95-9204-4f95-a694-0732218e178f")
  End Sub

  Public Shared Sub OpenConfiguratorLocation(ByVal message As String)
   _usageRecorder.RecordEvent("4bbfce95-9204-4f95-a694-0732218e178f", message)
  End Sub

  Public Shared Sub ActivateHomeMode()
   _usageRecorder.RecordEvent("e9239e2e-1139-4716-9424-baf3c229d4a3")
  End Sub

  Public Shared Sub ActivateHomeMode(ByVal message As String)
   _usageRecorder.RecordEvent("e9239e2e-1139-4716-9424-baf3c229d4a3", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Disposes the state handle entered when this SetupConfigurators was constructed.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'SetupConfigurators

 ''' <summary>
 ''' EditConfigurator pairs its own state id with five events.
 ''' </summary>
 Public Class EditConfigurator
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("cd9d7f24-2b38-43bd-b30c-9d94a9fc8820", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("cd9d7f24-2b38-43bd-b30c-9d94a9fc8820", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  ''' <summary>
  ''' Create and Save record separate events, and neither needs a state instance to be called.
  ''' </summary>
  Public Shared Sub Create()
   _usageRecorder.RecordEvent("dd1d39d6-2be0-4f65-af5e-bf527a8f273a")
  End Sub

  Public Shared Sub Create(ByVal message As String)
   _usageRecorder.RecordEvent("dd1d39d6-2be0-4f65-af5e-bf527a8f273a", message)
  End Sub

  Public Shared Sub Save()
   _usageRecorder.RecordEvent("91a078e0-abbe-463a-a6e4-bd6321cb17e8")
  End Sub

  Public Shared Sub Save(ByVal message As String)
   _usageRecorder.RecordEvent("91a078e0-abbe-463a-a6e4-bd6321cb17e8", message)
  End Sub

  Public Shared Sub Close()
   _usageRecorder.RecordEvent("371facf4-1bde-47b2-a6f5-f2aaf8638561")
  End Sub

  Public Shared Sub Close(ByVal message As String)
   _usageRecorder.RecordEvent("371facf4-1bde-47b2-a6f5-f2aaf8638561", message)
  End Sub

  Public Shared Sub ActivateHomeMode()
   _usageRecorder.RecordEvent("71ec784f-909e-4f2f-9f51-7e10f7d95c50")
  End Sub

  Public Shared Sub ActivateHomeMode(ByVal message As String)
   _usageRecorder.RecordEvent("71ec784f-909e-4f2f-9f51-7e10f7d95c50", message)
  End Sub

  Public Shared Sub BrowseForConfigurator()
   _usageRecorder.RecordEvent("fa413c88-15c3-4f2b-b409-107ef300aaee")
  End Sub

  Public Shared Sub BrowseForConfigurator(ByVal message As String)
   _usageRecorder.RecordEvent("fa413c88-15c3-4f2b-b409-107ef300aaee", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Disposes the handle exactly as the other nested classes do; only the state id chosen at
  ''' construction differs.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'EditConfigurator

 ''' <summary>
 ''' SubmitJob has one state and two events, Submit and ActivateHomeMode.
 ''' </summary>
 Public Class SubmitJob
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("211fefe0-e8cd-4b4d-ad73-93af3db15b42", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("211fefe0-e8cd-4b4d-ad73-93af3db15b42", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  ''' <summary>
  ''' Records submission as a one-off event; to span the submit, hold a SubmitJob instance around it
  ''' instead.
  ''' </summary>
  Public Shared Sub Submit()
   _usageRecorder.RecordEvent("b2be2cb1-2740-41ba-b427-f541cf38920c")
  End Sub

  Public Shared Sub Submit(ByVal message As String)
   _usageRecorder.RecordEvent("b2be2cb1-2740-41ba-b427-f541cf38920c", message)
  End Sub

  Public Shared Sub ActivateHomeMode()
   _usageRecorder.RecordEvent("60029b25-d6fc-4726-a7be-dd260a5086b8")
  End Sub

  Public Shared Sub ActivateHomeMode(ByVal message As String)
   _usageRecorder.RecordEvent("60029b25-d6fc-4726-a7be-dd260a5086b8", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'SubmitJob

 ''' <summary>
 ''' SetupWorker uses its own state id and events; its Apply and Cancel are distinct from
 ''' SetupConfigurators.Apply and Login.Cancel.
 ''' </summary>
 Public Class SetupWorker
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("fc2e47dc-3b16-4118-87b8-d0772b86eff4", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("fc2e47dc-3b16-4118-87b8-d0772b86eff4", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  Public Shared Sub Apply()
   _usageRecorder.RecordEvent("353baf9f-657a-430e-8cd7-194e9c878a56")
  End Sub

  Public Shared Sub Apply(ByVal message As String)
   _usageRecorder.RecordEvent("353baf9f-657a-430e-8cd7-194e9c878a56", message)
  End Sub

  Public Shared Sub Cancel()
   _usageRecorder.RecordEvent("6e8d8c1a-2e62-4933-a200-9b0911c74e9e")
  End Sub

  Public Shared Sub Cancel(ByVal message As String)
   _usageRecorder.RecordEvent("6e8d8c1a-2e62-4933-a200-9b0911c74e9e", message)
  End Sub

  Public Shared Sub ActivateHomeMode()
   _usageRecorder.RecordEvent("04f00987-56f6-4ef9-891f-da5543219fb3")
  End Sub

  Public Shared Sub ActivateHomeMode(ByVal message As String)
   _usageRecorder.RecordEvent("04f00987-56f6-4ef9-891f-da5543219fb3", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Disposes the state handle entered when this SetupWorker was constructed.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'SetupWorker

 ''' <summary>
 ''' NotifyingUserAboutError has one state and a single event, ShowStatusPage.
 ''' </summary>
 Public Class NotifyingUserAboutError
  Implements IDisposable
#Region " Members "

  Private _state As IDisposable

#End Region 'Members

#Region " Construction "

  Public Sub New()
   _state = _usageRecorder.EnterState("bb6bd990-0d2d-4cdb-8b4d-21c63c0d9fd0", Nothing)
  End Sub

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("bb6bd990-0d2d-4cdb-8b4d-21c63c0d9fd0", message)
  End Sub

#End Region 'Construction

#Region " Shared Methods "

  ''' <summary>
  ''' Records ShowStatusPage with or without a message; both overloads share one id.
  ''' </summary>
  Public Shared Sub ShowStatusPage()
   _usageRecorder.RecordEvent("f4d26972-e352-4dbc-a2ad-9a4094f8d020")
  End Sub

  Public Shared Sub ShowStatusPage(ByVal message As String)
   _usageRecorder.RecordEvent("f4d26972-e352-4dbc-a2ad-9a4094f8d020", message)
  End Sub

#End Region 'Shared Methods

#Region " IDisposable "

  ''' <summary>
  ''' Disposes the state handle entered when this object was constructed.
  ''' </summary>
  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

#End Region 'IDisposable

 End Class 'NotifyingUserAboutError

#End Region 'Shared Members

End Class 'AutomateWorksWorker
End Namespace
