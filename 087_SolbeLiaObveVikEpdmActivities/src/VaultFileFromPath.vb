' Fetches a vault file by its local path and the requested version instead of by id. The id
' parameter passed in by the base class is ignored here.
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class VaultFileFromPath
    Inherits VaultObject(Of SolbeLia.ObveVik.Activities.Api.IEpdmFile)

    <RequiredArgument()>
    <OverloadGroup("LocalPath")>
    <Category("Input")>
    <Description("Local path of vault file to get.")>
    Public Property Path As InArgument(Of String)

    <Category("Input")>
    <Description("File version to get.")>
    Public Property Version As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))

    Protected Overrides Function GetVaultObject(c As NativeActivityContext, vault As SolbeLia.SolidWorks.PdmEnterprise.VaultConnection, id As Integer) As SolbeLia.ObveVik.Activities.Api.IEpdmFile
        Dim versionValue As Integer = Me.Version.Get(c)
        Dim filePath As String = Me.Path.Get(c)

        Dim file As SolbeLia.ObveVik.Activities.Api.IEpdmFile = Nothing

        Try
            ' The version comes from Version, which is bound to the expression 0 by default.
            file = vault.Vault.GetFile(filePath, versionValue)
        Catch ex As SolbeLia.SolidWorks.PdmEnterprise.FileNotFoundException
            file = Nothing
        End Try

        Return file
    End Function
End Class
