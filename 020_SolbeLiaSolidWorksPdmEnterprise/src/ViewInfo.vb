' Presents one vault view entry from the API through the IVaultView interface as read-only
' properties that return its fields.
Imports System
Imports EPDM.Interop.epdm

<CLSCompliant (False)> _
Public Class ViewInfo
Implements Interfaces.Cad.IVaultView

    Private _info As EdmViewInfo


    Public Sub New(info As EdmViewInfo)
        _info = info
    End Sub

    ''' <summary>
    ''' The API reports login as an integer flag, and any nonzero value counts as logged in.
    ''' </summary>
    Public ReadOnly Property IsLoggedIn() As Boolean Implements Interfaces.Cad.IVaultView.IsLoggedIn
        Get
            Return (_info.mbLoggedIn <> 0)
        End Get
End Property

Public ReadOnly Property VaultName() As String Implements Interfaces.Cad.IVaultView.VaultName
Get
Return _info.mbsVaultName
End Get
End Property

Public ReadOnly Property VaultId() As String Implements Interfaces.Cad.IVaultView.VaultId
Get
Return _info.mbsVaultID
End Get
End Property

Public ReadOnly Property ViewId() As String Implements Interfaces.Cad.IVaultView.ViewId
Get
Return _info.mbsViewID
End Get
End Property

Public ReadOnly Property VaultPath() As String Implements Interfaces.Cad.IVaultView.VaultPath
Get
Return _info.mbsPath
End Get
End Property
End Class
