' Synchronizes the cache against the server, either blocking or by starting the async version,
' then forces a garbage collection. The one-argument overload uses a token that cannot be
' cancelled.
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        Public Overloads Sub SynchronizeCache(cancel As CancellationToken, synchronous As Boolean)
            If synchronous Then
                Me.SynchronizeCache(cancel, ListSynchronizationMode.Server)
            Else
                Me.SynchronizeCacheAsync(cancel, ListSynchronizationMode.Server)
            End If

            ' In the asynchronous case this runs once the sync has been started, not after it
            ' finishes.
            GC.Collect()
        End Sub

        ''' <summary>
        ''' Synchronizes the Application Cache and collects the garbage.
        ''' </summary>
        Public Overloads Sub SynchronizeCache(synchronous As Boolean)
            Me.SynchronizeCache(CancellationToken.None, synchronous)
        End Sub

    End Class

End Namespace
