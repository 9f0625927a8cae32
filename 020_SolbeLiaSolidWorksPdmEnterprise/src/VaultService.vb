' Serves vault views and connections for the Interfaces.Cad.IVaultService contract. Views lists
' the vault views once through a new EdmVault5 and caches them. IsAvailable probes by reading
' Views, and any exception marks the service unavailable for the life of the instance.
' GetConnection keeps one VaultConnection per view name until FlushConnections clears them.
Imports EPDM.Interop.epdm

Public Class VaultService
    Implements SolbeLia.Interfaces.Cad.IVaultService

    ''' <summary>
    ''' Nothing means the probe has not run yet.
    ''' </summary>
    Private _isAvailable As Boolean?
    ''' <summary>
    ''' Uses the default string comparer, so keys are case-sensitive, unlike the case-insensitive
    ''' match in GetView.
    ''' </summary>
    Private _connections As New Dictionary(Of String, SolbeLia.Interfaces.Cad.IVaultConnection)

    Public ReadOnly Property IsAvailable As Boolean Implements Interfaces.Cad.IVaultService.IsAvailable
        Get
            If _isAvailable Is Nothing Then
                Try
                    ' The value is unused. Reading Views forces the enumeration, and on success it
                    ' also fills the _views cache.
                    Dim v = Views
                    _isAvailable = True
                Catch ex As Exception
                    Trace.TraceInformation("Vault service is not available: " & ex.Message)
                    ' The outcome is cached and never retried. After a failure _views stays
                    ' Nothing, so a later direct read of Views tries again.
                    _isAvailable = False
                End Try
            End If
            Return _isAvailable
        End Get
    End Property

    Public Function GetConnection(viewName As String, loginAuto As Boolean, userName As String, password As String) As Interfaces.Cad.IVaultConnection Implements Interfaces.Cad.IVaultService.GetConnection
        ' Only the first call for a view name uses loginAuto, userName and password. Later calls
        ' return the cached connection and ignore these arguments.
        If Not _connections.ContainsKey(viewName) Then
            _connections.Add(viewName, New VaultConnection(viewName, loginAuto, userName, password))
        End If
        Return _connections.Item(viewName)
    End Function

    Public ReadOnly Property Views As IEnumerable(Of SolbeLia.Interfaces.Cad.IVaultView) Implements Interfaces.Cad.IVaultService.Views
        Get
            If _views Is Nothing Then
                Dim viewList = New List(Of Interfaces.Cad.IVaultView)
                Dim v = New EdmVault5
                ' Starts empty; GetVaultViews fills it in place.
                Dim viewInfo As EdmViewInfo() = New EdmViewInfo() {}
                CType(v, IEdmVault11).GetVaultViews(viewInfo, False)
                For Each vi In viewInfo
                    Dim vaultView = New ViewInfo(vi)
                    viewList.Add(vaultView)
                Next
                _views = viewList
            End If
            Return _views
        End Get
    End Property
    Dim _views As List(Of Interfaces.Cad.IVaultView)

    Public Function GetView(viewName As String) As Interfaces.Cad.IVaultView Implements Interfaces.Cad.IVaultService.GetView
        ' Matches VaultName ignoring case and returns Nothing when no view matches.
        Return Views.Where(Function(f) String.Equals(f.VaultName, viewName, StringComparison.InvariantCultureIgnoreCase)).FirstOrDefault
    End Function

    Public Sub FlushConnections() Implements Interfaces.Cad.IVaultService.FlushConnections
        ' Only removes the cached entries. The next GetConnection for a name builds a new
        ' VaultConnection.
        _connections.Clear()
    End Sub

    Private disposedValue As Boolean

End Class
