' Hands out one shared TraceSource per assembly, or per named group of assemblies, and writes
' Verbose enter and leave records naming a traced method, its caller and the current thread.
' Instance inspects the stack to find the assembly that read it, turns that assembly into a key,
' and returns the cached source for that key, creating it on first use. Enter and Leave find the
' traced method by stack depth, so they must be called directly from it.
Imports System.Reflection
Imports System.Diagnostics
Imports System.Threading

Namespace Diagnostics
Public Class StructuredTraceSource
    Inherits TraceSource

    ''' <summary>
    ''' Cache of sources by key; Instance's lock on it also covers _assemblyKeys, which is reached
    ''' only through GetAssemblyKey.
    ''' </summary>
    Private Shared _traceSourceInstances As New Dictionary(Of String, StructuredTraceSource)
    Private Shared _assemblyKeys As New Dictionary(Of Assembly, String)

    Private _enteringLabel As String = "Entering"
    Private _leavingLabel As String = "Leaving"

    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Sub New(name As String, defaultLevel As SourceLevels)
        MyBase.new(name, defaultLevel)
    End Sub

#Region "Implementation"
    Public Sub Enter()
        ' For A calling B calling Enter, this logs "Entering X.A-->Y.B (Thread 7)", where X and Y
        ' are the declaring types; CallingMethod(2) reaches two frames above Enter.
        TraceData(TraceEventType.Verbose, 0, String.Format("{0} {1}-->{2} (Thread {3})", _enteringLabel, CallingMethod(2).FullName, CallingMethod().FullName, Thread.CurrentThread.NameOrId))
    End Sub
    Public Sub Leave()
        TraceData(TraceEventType.Verbose, 0, String.Format("{0} {1} (Thread {2})", _leavingLabel, CallingMethod().FullName, Thread.CurrentThread.NameOrId))
    End Sub

    Private Sub Indent(increment As Integer)
        For Each listener As TraceListener In Listeners
            With listener
                .IndentLevel += increment
            End With
        Next
    End Sub

    Private Shared Function CallingMethod() As MethodBase
        Return CallingMethod(2)
    End Function
    Private Shared Function CallingMethod(backTrack As Integer) As MethodBase
        ' Frame 0 is this method, so backTrack 1 returns the caller's caller and 2 returns one
        ' frame further up.
        Return New StackTrace().GetFrame(backTrack + 1).GetMethod()
    End Function
#End Region

    ''' <summary>
    ''' Steps back one frame past this getter to reach the reader of Instance; the lock makes
    ''' concurrent first reads create only one source per key.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As StructuredTraceSource
        Get
            ' We want to get the originating assembly
            Dim thisMethod As MethodBase = CallingMethod(1)
            Dim a As Assembly = thisMethod.DeclaringType.Assembly
            SyncLock _traceSourceInstances
            Dim assemblyKey = StructuredTraceSource.GetAssemblyKey(a)
            If _traceSourceInstances.ContainsKey(assemblyKey) Then
                Return _traceSourceInstances(assemblyKey)
            Else
                Dim trace As New StructuredTraceSource(assemblyKey)
                _traceSourceInstances.Add(assemblyKey, trace)
                Return trace
            End If
            End SyncLock
        End Get
    End Property

    Private Shared Function GetAssemblyKey(a As Assembly) As String
        If _assemblyKeys.ContainsKey(a) Then
            Return _assemblyKeys(a)
        Else
            Dim key = a.GetName.Name
            Dim attributes() = a.GetCustomAttributes(GetType(TraceSourceGroupAttribute), False)
            If attributes.Count > 0 Then
                key = DirectCast((attributes.First), TraceSourceGroupAttribute).GroupName
            End If
            _assemblyKeys.Add(a, key)
            Return key
        End If
    End Function

End Class
End Namespace
