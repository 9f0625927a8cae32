Imports SolbeLia.Library

Namespace UsageProxy
''' <summary>
''' Usage tracking of the AutomateWorks 6 add-in and programs: one shared recorder, a state for each
''' configurator run and each command run, and one-off events of the command steps.
''' </summary>
Public Class AutomateWorks6

 Private Shared _usageRecorder As New SolbeLia.Library.UsageRecorder

 Public Shared ReadOnly Property UsageRecorder() As SolbeLia.Library.UsageRecorder
  Get
   Return _usageRecorder
  End Get
 End Property

 Public Shared Sub BeginSession(ByVal entryPoint As String, ByVal version As Version, ByVal hostName As String, ByVal hostVersion As String)
  _usageRecorder.BeginSession("<usage-application-id>", entryPoint, version.ToString(), hostName, hostVersion)
 End Sub

 Public Shared Sub EndSession()
  _usageRecorder.EndSession()
 End Sub

 ''' <summary>
 ''' Spans the run of a configurator, from the first step to the last.
 ''' </summary>
 Public Class RunningConfigurator
  Implements IDisposable

  Private _state As IDisposable

  Public Sub New()
   _state = _usageRecorder.EnterState("31e4ccc4-705b-4ffc-97e8-da082a11b0dd", Nothing)
  End Sub

  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

 End Class 'RunningConfigurator

 ''' <summary>
 ''' Spans the execution of one command; the shared events mark its steps.
 ''' </summary>
 Public Class ExecutingCommand
  Implements IDisposable

  Private _state As IDisposable

  Public Sub New(ByVal message As String)
   _state = _usageRecorder.EnterState("87f6eca3-3e4f-442b-b432-edd81fe64eff", message)
  End Sub

  Public Shared Sub CommandCreated(ByVal message As String)
   _usageRecorder.RecordEvent("f05289d0-44d6-4e6e-a67c-834f291291c0", message)
  End Sub

  Public Shared Sub StartedExecuting(ByVal message As String)
   _usageRecorder.RecordEvent("e86b1553-2aa7-4046-84d0-e40988a436ad", message)
  End Sub

  Public Shared Sub CompletedExecuting(ByVal message As String)
   _usageRecorder.RecordEvent("e70b5c7b-c82f-48df-aa09-8fb73b1b82d2", message)
  End Sub

  Private Sub Dispose() Implements IDisposable.Dispose
   _state.Dispose()
  End Sub

 End Class 'ExecutingCommand

End Class 'AutomateWorks6
End Namespace
