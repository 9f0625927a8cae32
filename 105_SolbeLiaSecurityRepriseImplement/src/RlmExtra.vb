Imports System.Runtime.InteropServices

Namespace Global.SolbeLia.Security.Reprise

    ''' <summary>
    ''' The RLM functions that call back into managed code: licence refresh reports each licence
    ''' file, the automatic heartbeat reports each checked-out licence. The callback is passed as
    ''' a function pointer made from a delegate that the caller keeps alive.
    ''' </summary>
    Public NotInheritable Class RlmExtra

        Private Sub New()
        End Sub

        <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
        Public Delegate Sub RefreshCallback(licenseFile As IntPtr, license As IntPtr, status As Integer)

        <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
        Public Delegate Sub HeartbeatCallback(rlmHandle As IntPtr, licenseHandle As IntPtr, status As Integer)

        <DllImport(RLM.LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_act_refresh(rlmHandle As IntPtr, isv As String, callback As IntPtr) As Integer
        End Function

        <DllImport(RLM.LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_auto_hb(rlmHandle As IntPtr, interval As Integer, notifyStarted As Integer, callback As IntPtr) As Integer
        End Function

    End Class

End Namespace
