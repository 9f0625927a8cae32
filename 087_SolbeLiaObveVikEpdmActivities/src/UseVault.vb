Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports System.ComponentModel
Imports System.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise

<ActivityGroup("Interact with EPDM")>
<CLSCompliant(False)>
Public Class UseVault
    Inherits ObveVikActivityBase

    <RequiredArgument()>
    <Category("Input")>
    <Description("Id of vault section in ObveVik Profile.")>
    Public Property VaultRef As InArgument(Of String)

    ''' <summary>
    ''' Resolves a vault section from the ObveVik profile and opens a connection to that vault.
    ''' </summary>
    Protected Overrides Sub Execute(context As NativeActivityContext)
        MyBase.Execute(context)
        ' A disabled activity completes at once without reading VaultRef or touching the vault.
        If Not IsEnabled.Get(context) Then
            OnCompleted(context)
            Return
        End If

        Dim cw = GetObveVik(context)

        Dim vaultRefValue = Me.VaultRef.Get(context)
        If String.IsNullOrEmpty(vaultRefValue) Then
            Throw New ArgumentException("VaultRef is not defined.")
        End If

        ' The vault section is looked up in the profile by VaultRef.
        Dim section = cw.DocumentManagerMode.Application.Profile.Root.FindChild(Of EpdmVaultSection)(vaultRefValue)
        If section Is Nothing Then
            Throw New InvalidOperationException("Vault section " & vaultRefValue & " not found.")
        End If

        Dim conn = New SolbeLia.SolidWorks.PdmEnterprise.VaultConnection(section.VaultName, section.AutoLogin, section.User, section.Password)

        ' A failed open shows a notification and then rethrows, so the activity faults.
        Try
            conn.Open()
        Catch ex As Exception
            cw.ShowNotification("Failed to open EPDM vault connection.")
            Throw
        End Try

        If Not conn.IsOpen Then
            OnCompleted(context)
        End If

    End Sub

End Class
