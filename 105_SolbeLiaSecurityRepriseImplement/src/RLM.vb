Imports System.Runtime.InteropServices

Namespace Global.SolbeLia.Security.Reprise

    ''' <summary>
    ''' The RLM client library functions: init and close, check-out and check-in, license and
    ''' product queries, activation, revocation, host id. Strings are ANSI; buffers are filled by
    ''' the library and end with a zero byte.
    ''' </summary>
    Public NotInheritable Class RLM

        Friend Const LibraryName As String = "rlm.dll"

        Private Sub New()
        End Sub

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_init(licenseDirectory As String, applicationDirectory As String, license As String) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_close(rlmHandle As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_putenv(setting As String) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_checkout(rlmHandle As IntPtr, product As String, version As String, count As Integer) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_checkin(licenseHandle As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_license_stat(licenseHandle As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_license_roaming(licenseHandle As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_license_server(licenseHandle As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_license_ver(licenseHandle As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_license_exp(licenseHandle As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_license_options(licenseHandle As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_errstring_num(status As Integer, <[Out]> buffer As Byte()) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_act_new_handle(rlmHandle As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_act_set_handle(activationHandle As IntPtr, [option] As Integer, value As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_act_destroy_handle(activationHandle As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_activate(rlmHandle As IntPtr, url As String, activationKey As String, count As Integer, <[Out]> license As Byte(), activationHandle As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_act_revoke(rlmHandle As IntPtr, url As String, product As String) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_products(rlmHandle As IntPtr, product As String, version As String) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_first(products As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_next(products As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_name(products As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_ver(products As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_exp(products As IntPtr) As IntPtr
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_count(products As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_product_current_inuse(products As IntPtr) As Integer
        End Function

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Sub rlm_products_free(products As IntPtr)
        End Sub

        <DllImport(LibraryName, CharSet:=CharSet.Ansi, CallingConvention:=CallingConvention.Cdecl)>
        Public Shared Function rlm_hostid(rlmHandle As IntPtr, type As Integer, <[Out]> hostId As Byte()) As IntPtr
        End Function

    End Class

End Namespace
