' Opens an EPDM vault connection from login values given directly as workflow arguments, with no
' profile section lookup, and passes it to an inline child body. Execute reads the four inputs,
' builds and opens a VaultConnection, then, if it is open and a UseVault handler exists, schedules
' that handler with the connection. OnCompleted runs either once the handler finishes or straight
' away.
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports System.Activities
Imports System.ComponentModel

<CLSCompliant(False)>
<[ActivityGroup]("Interact with EPDM")>
Public Class UsingNewEpdmVault
    Inherits ObveVikActivityBase

#Region "Properties"

    ''' <inheritdoc>
    <Description("Vault view name")>
    <Category("Input")>
    <RequiredArgument>
    Public Property VaultName As InArgument(Of String)

    ''' <inheritdoc>
    <Description("Login auto.")>
    <Category("Input")>
    <RequiredArgument>
    Public Property LoginAuto As InArgument(Of Boolean)

    ''' <inheritdoc>
    <Description("User.")>
    <Category("Input")>
    <RequiredArgument>
    Public Property User As InArgument(Of String)

    ''' <inheritdoc>
    <Description("Password.")>
    <Category("Input")>
    <RequiredArgument>
    Public Property Password As InArgument(Of String)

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

        ' When disabled, the activity completes before any input is read, so an empty vault name
        ' raises no error.
        If Not Me.IsEnabled.Get(context) Then
            Me.OnCompleted(context)
            Return
        End If
        Dim implementation = GetObveVik(context)

        Dim autoLogin = Me.LoginAuto.Get(context)
        Dim userName = Me.User.Get(context)
        Dim userPassword = Me.Password.Get(context)
        Dim viewName = Me.VaultName.Get(context)

        ' Only the view name is checked here; user and password go to the connection unchanged,
        ' even if null or empty.
        If String.IsNullOrEmpty(viewName) Then Throw New ArgumentException("Vault name is not defined.")

        Dim conn = New VaultConnection(viewName, autoLogin, userName, userPassword)

        ' A failed open shows a notification and rethrows, so the activity faults. The IsOpen check below
        ' decides whether the body runs.
        Try
            conn.Open()
        Catch ex As Exception
            implementation.ShowNotification("Failed to open EPDM vault connection.")
            Throw
        End Try

        ' If Open returns without throwing but the connection is still not open, the body is
        ' skipped and the activity just completes.
        If conn.IsOpen Then
            If Not Me.UseVault Is Nothing AndAlso Not Me.UseVault.Handler Is Nothing Then
                ' For the next fully inline activity.

                ' Create arguments for activity.
                Dim arguments = New Dictionary(Of String, Object)()
                ' The key is the delegate's property name, "Vault", which is how the scheduler
                ' binds conn to the delegate's Vault argument.
                arguments.Add(NameOf(Me.UseVault.Vault), conn)

                ' Execute activity.
                context.ScheduleDelegate(Me.UseVault, arguments, AddressOf Me.OnCompleted)
            Else
                ' For the compiled activity.
                Me.OnCompleted(context)
            End If
        Else
            Me.OnCompleted(context)
        End If
    End Sub

#End Region

End Class
