Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession

    Partial Public Class SolidWorksWatchDog

        ''' <summary>
        ''' Attaches to the running SolidWorks registered under the revision's ProgId and tracks its
        ''' process. Returns False while none is registered.
        ''' </summary>
        Public Function TryConnectToSolidWorks(Optional maximizeWindow As Boolean = False) As Boolean
            Dim instance As SldWorks
            Try
                instance = TryCast(Marshal.GetActiveObject(_revision.ProgId), SldWorks)
            Catch ex As Exception
                Trace.WriteLine("Failed to get SolidWorks instance: " & ex.Message, Me.GetType.Name)
                Return False
            End Try
            If instance Is Nothing Then Return False

            _solidWorks = instance
            Dim found As Process = Process.GetProcessById(_solidWorks.GetProcessID())
            SyncLock _processLock
                If _currentSwProcess IsNot Nothing Then _currentSwProcess.Dispose()
                _currentSwProcess = found
            End SyncLock
            If maximizeWindow Then
                Call ShowWindowAsync(New IntPtr(CType(_solidWorks.Frame(), Frame).GetHWnd()), SW_SHOWMAXIMIZED)
            End If
            OnSolidWorksChanged(EventArgs.Empty)
            _startupCompleted.Set()
            Return True
        End Function

        ''' <summary>
        ''' Attaches to a running SolidWorks, or starts one and waits until it can be attached.
        ''' </summary>
        Public Function TryStartSolidWorks() As Boolean
            Return TryConnectToSolidWorks() OrElse TryStartCadSession(False)
        End Function

        ''' <summary>
        ''' Closes the attached SolidWorks and waits for its process to end; ShutdownCompleted is set
        ''' when it has.
        ''' </summary>
        Public Sub ShutDownCadSession() Implements SolbeLia.Interfaces.Cad.ICadWatchdog.ShutDownCadSession
            If _solidWorks IsNot Nothing Then
                _solidWorks.ExitApp()
                _solidWorks = Nothing
                OnSolidWorksChanged(EventArgs.Empty)
            End If
            Dim tracked As Process
            SyncLock _processLock
                tracked = _currentSwProcess
                _currentSwProcess = Nothing
            End SyncLock
            If tracked IsNot Nothing Then
                tracked.WaitForExit()
                tracked.Dispose()
            End If
            _shutdownCompleted.Set()
        End Sub
    End Class
End Namespace
