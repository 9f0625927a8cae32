' Fetches a vault folder by its local path, read from the required Path argument. The id parameter
' supplied by the base class is not used.
Imports System.Activities
Imports System.ComponentModel
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class VaultFolderFromPath
    Inherits VaultObject(Of SolbeLia.ObveVik.Activities.Api.IEpdmFolder)

    <RequiredArgument()>
    <OverloadGroup("LocalPath")>
    <Category("Input")>
    <Description("Local path of folder to get.")>
    Public Property Path As InArgument(Of String)

    Protected Overrides Function GetVaultObject(c As NativeActivityContext, vault As SolbeLia.SolidWorks.PdmEnterprise.VaultConnection, id As Integer) As SolbeLia.ObveVik.Activities.Api.IEpdmFolder
        Dim folderPath = Me.Path.Get(c)
        ' The path is passed through unchanged, and whatever GetFolder returns or throws reaches
        ' the caller directly, because nothing here catches a lookup failure.
        Dim folder = vault.Vault.GetFolder(folderPath)
        Return folder
    End Function
End Class
