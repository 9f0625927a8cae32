' Returns the vault folder whose id is passed in by the base class, using no arguments of its own.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities.Api

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class VaultFolder
    Inherits VaultObject(Of SolbeLia.ObveVik.Activities.Api.IEpdmFolder)

    Protected Overrides Function GetVaultObject(c As NativeActivityContext, vault As SolbeLia.SolidWorks.PdmEnterprise.VaultConnection, id As Integer) As SolbeLia.ObveVik.Activities.Api.IEpdmFolder
        Dim folder = vault.Vault.GetFolder(id)
        Return folder
    End Function
End Class
