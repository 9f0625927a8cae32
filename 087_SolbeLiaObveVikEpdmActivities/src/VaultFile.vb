' Fetches one file from an open vault connection by its id, at the version given in Version.
' ParentFolderId decides which GetFile overload is used.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities
Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class VaultFile
    Inherits VaultObject(Of SolbeLia.ObveVik.Activities.Api.IEpdmFile)

    <RequiredArgument()>
    <Category("Input")>
    <Description("File version to get.")>
    Public Property Version As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))

    <Category("Input")>
    <Description("Parent folder id")>
    Public Property ParentFolderId As InArgument(Of Integer) = New InArgument(Of Integer)(New VisualBasicValue(Of Integer)("0"))

    Protected Overrides Function GetVaultObject(c As NativeActivityContext, vault As SolbeLia.SolidWorks.PdmEnterprise.VaultConnection, id As Integer) As SolbeLia.ObveVik.Activities.Api.IEpdmFile
        Dim versionValue As Integer = Me.Version.Get(c)
        Dim parent As Integer = Me.ParentFolderId.Get(c)

        Dim file As SolbeLia.SolidWorks.PdmEnterprise.File = Nothing

        ' For an Integer, comparing with Nothing is the same as comparing with 0, so both tests
        ' check one case. If ParentFolderId keeps its default of 0, the call is GetFile(id,
        ' version); a value such as 12 leads to GetFile(id, version, 12).
        If parent = Nothing OrElse parent = 0 Then
            file = vault.Vault.GetFile(id, versionValue)
        Else
            file = vault.Vault.GetFile(id, versionValue, parent)
        End If

        Return file
    End Function
End Class
