Imports EPDM.Interop.epdm

Public Class VaultHelper
    ''' <summary>
    ''' True when the path lies in any local vault view folder. The match ignores letter case
    ''' and requires a folder boundary right after the view path.
    ''' </summary>
    Public Shared Function IsVaultProfile(ByVal path As String) As Boolean
        Dim vault As EdmVault5 = New EdmVault5()
        ' An empty array is passed in, and GetVaultViews fills it with the views.
        Dim views() As EdmViewInfo = New EdmViewInfo(-1) {}
        DirectCast(vault, IEdmVault11).GetVaultViews(views, False)
        For Each v As EdmViewInfo In views
            If path.StartsWith(v.mbsPath, System.StringComparison.OrdinalIgnoreCase) AndAlso (path.Length = v.mbsPath.Length OrElse v.mbsPath.EndsWith("\") OrElse v.mbsPath.EndsWith("/") OrElse path(v.mbsPath.Length) = "\"c OrElse path(v.mbsPath.Length) = "/"c) Then Return True
        Next v
        Return False
    End Function

    Public Shared Function StripVaultRoot(ByVal path As String) As String
        Dim vault As EdmVault5 = New EdmVault5()
        Dim views() As EdmViewInfo = New EdmViewInfo(-1) {}
        DirectCast(vault, IEdmVault11).GetVaultViews(views, False)
        For Each v As EdmViewInfo In views
            ' The first matching view wins. For example, view "C:\Vault" and path
            ' "C:\Vault\Profiles\a.xml" give "\Profiles\a.xml", which keeps the leading
            ' separator. A path with no match comes back unchanged.
            If path.StartsWith(v.mbsPath, System.StringComparison.OrdinalIgnoreCase) AndAlso (path.Length = v.mbsPath.Length OrElse v.mbsPath.EndsWith("\") OrElse v.mbsPath.EndsWith("/") OrElse path(v.mbsPath.Length) = "\"c OrElse path(v.mbsPath.Length) = "/"c) Then Return path.Substring(v.mbsPath.Length)
        Next v
        Return path
    End Function
End Class
