' Contract for a service that starts, checks and shuts down a CAD session and opens new document
' contexts. It exposes wait handles for startup and shutdown and can switch add-ins off and back
' on.
Imports SolbeLia.Interfaces.Application

Public Interface ICadWatchdog
    ReadOnly Property IsCadSessionAvailable As Boolean
    Function TryStartCadSession(ByVal maximizeWindow As Boolean) As Boolean
    Function StartNewContext(ByVal hidden As Boolean, ByVal maximizeWindow As Boolean, ByVal windowWidth As Integer, ByVal windowHeight As Integer, ByVal previousContext As IDocumentContext) As IDocumentContext
    Sub ShutDownCadSession()
    Property RevisionToUse As IComObjectRevision
    ReadOnly Property StartupCompleted As Threading.WaitHandle
    ReadOnly Property ShutdownCompleted As Threading.WaitHandle

    ''' <summary>
    ''' If set to False, the interop session will be closed.
    ''' </summary>
    Property IsEnabled As Boolean

    ''' <summary>
    ''' The returned names have the type EnableAddins takes, so they can be passed back to it.
    ''' </summary>
    Function DisableAddins() As IEnumerable(Of String)
    Sub EnableAddins(addins As IEnumerable(Of String))
End Interface
