''' <summary>
''' Returns vault connections by view name and login data, lists and finds views, and flushes
''' connections.
''' </summary>
Public Interface IVaultService

    Function GetConnection(ByVal viewName As String, ByVal loginAuto As Boolean, ByVal userName As String, ByVal password As String) As IVaultConnection
    Sub FlushConnections()

    ReadOnly Property Views As IEnumerable(Of IVaultView)
    ReadOnly Property IsAvailable As Boolean

    Function GetView(ByVal viewName As String) As IVaultView
End Interface
