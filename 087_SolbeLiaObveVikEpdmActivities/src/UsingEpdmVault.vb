Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports System.Activities
Imports System.ComponentModel

<CLSCompliant(False)>
<[ActivityGroup]("Interact with EPDM")>
<[Designer](GetType(UsingEpdmDesigner))>
Public Class UsingEpdmVault
    Inherits ObveVikActivityBase

#Region "Properties"

    ''' <summary>
    ''' Reference to vault section.
    ''' </summary>
    <Description("Id of vault section in ObveVik Profile.")>
    <Category("Input")>
    <RequiredArgument>
    Public Property VaultRef As InArgument(Of String)

#End Region

#Region "Property References"

    ''' <summary>
    ''' A delegate which takes EPDM vault connection.
    ''' </summary>
    <Browsable(False)>
    Public Property UseVault As VaultDelegate

#End Region

#Region "Execute Override"

    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)
        MyBase.Execute(context)

        If Not Me.IsEnabled.Get(context) Then
            Me.OnCompleted(context)
            Return
        End If

        Dim implementation = GetObveVik(context)

        Dim vaultReference = Me.VaultRef.Get(context)

        ' An empty reference fails at once instead of searching the profile for a blank id.
        If String.IsNullOrEmpty(vaultReference) Then Throw New ArgumentException("VaultRef is not defined.")

        ' The section is found under the profile root by its id. A missing section is an error,
        ' not a skip.
        Dim vaultSection = implementation.DocumentManagerMode.Application.Profile.Root.FindChild(Of EpdmVaultSection)(vaultReference)

        If vaultSection Is Nothing Then Throw New InvalidOperationException($"Vault section {vaultReference} not found.")

        Dim conn = New VaultConnection(vaultSection.VaultName, vaultSection.AutoLogin, vaultSection.User, vaultSection.Password)

        ' A failed open shows a notification and is rethrown so the activity faults. The IsOpen check below
        ' then decides whether the body runs.
        Try
            conn.Open()
        Catch ex As Exception
            implementation.ShowNotification("Failed to open EPDM vault connection.")
            Throw
        End Try

        If conn.IsOpen Then
            If Not Me.UseVault Is Nothing AndAlso Not Me.UseVault.Handler Is Nothing Then
                ' For the next fully inline activity.

                ' Create arguments for activity.
                Dim arguments = New Dictionary(Of String, Object)()
                ' ScheduleDelegate binds by name, so this key must equal the VaultDelegate.Vault
                ' property name.
                arguments.Add(NameOf(Me.UseVault.Vault), conn)

                ' Execute activity.
                context.ScheduleDelegate(Me.UseVault, arguments, AddressOf Me.OnCompleted)
            Else
                ' For the compiled activity.
                Me.OnCompleted(context)
            End If
        Else
            ' Without an open connection the body is never scheduled and the activity simply
            ' completes.
            Me.OnCompleted(context)
        End If
    End Sub

#End Region

End Class
