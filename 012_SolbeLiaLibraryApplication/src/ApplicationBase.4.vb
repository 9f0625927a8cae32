' Hands out the application's queued tasks one at a time, removing each from the queue as it is
' yielded, until the queue count drops to zero.
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Common.CommonUtilities
Imports SolbeLia.Library.Common.DevelopmentUtilities
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports System.Security.Cryptography
Imports Microsoft.Practices.Unity
Imports SolbeLia.EnterpriseLibrary
Namespace SolbeLia.Library.Application
    ''' --------------------------------------------------------------------------------
    ''' <summary>
    ''' The base object for applications.
    ''' </summary>
    ''' --------------------------------------------------------------------------------
    Partial Public MustInherit Class ApplicationBase
        Inherits Common.ObservableBase(Of Interfaces.Application.IFeed)
        Implements Interfaces.Application.IApplication


        ''' --------------------------------------------------------------------------------
        ''' <summary>
        ''' Yields the tasks which are queued until the queue is empty
        ''' </summary>
        ''' --------------------------------------------------------------------------------
        ''' <remarks></remarks>
        Private Iterator Function GetQueuedTasks() As IEnumerable(Of Task)
            ' Because this is an iterator, nothing is dequeued until the caller enumerates. Count
            ' is re-read on every pass, so tasks added while enumeration is running are also
            ' yielded.
            Do While Me._taskQueue.ap.Count > 0
                Dim currentTask As Task = Nothing
                ' When TryDequeue returns False nothing is yielded, and the loop simply tests the
                ' count again.
                If Me._taskQueue.ap.TryDequeue(currentTask) Then
                    Yield currentTask
                End If
            Loop
        End Function
    End Class
End Namespace
