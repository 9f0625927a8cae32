' Gets the user logged in to the vault, writes it to the Value output, and can run an attached
' child delegate that receives that user. Execute checks for cancellation both before and after
' the base Execute call. It then stops early if the activity is disabled, and throws if there is
' no vault connection or no logged-in user. The activity completes through OnCompleted, either
' directly or as the completion callback of the scheduled delegate.
Imports System.Activities
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise

Namespace Activities
    Public Class UserNameDelegate
        Inherits ActivityDelegate

        Public Property UserName As InArgument(Of String)

    End Class

    Public Class UserDelegate
        Inherits ActivityDelegate
        ''' <summary>
        ''' The property name User is the key Execute uses in its argument dictionary, so the
        ''' runtime binds the value only while the two names match.
        ''' </summary>
        Property User As DelegateInArgument(Of Api.IEpdmUser)

    End Class

    ''' <summary>
    ''' Get the logged in user in the vault.
    ''' </summary>
    <Api.ActivityGroup("Interact with EPDM")>
    <CLSCompliant(False)>
    Public Class LoggedInUser
        Inherits VaultActivity

        Public Property Value As OutArgument(Of Api.IEpdmUser)

        Public Property UseValue As UserDelegate

        Protected Overrides Sub Execute(context As NativeActivityContext)
            Dim obveVik = GetObveVik(context)
            If obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested() Then
                Return
            End If

            MyBase.Execute(context)

            ' Both operands are evaluated because Or does not short-circuit; either a cancellation
            ' or a disabled activity completes without touching the vault.
            If (obveVik IsNot Nothing AndAlso obveVik.IsCancellationRequested = True) Or Me.IsEnabled.Get(context) = False Then
                OnCompleted(context)
                Return
            End If

            Dim vaultConnection = GetVaultConnection(context)

            If vaultConnection Is Nothing Then
                Throw New InvalidOperationException("Vault is not defined.")
            End If

            Dim _user As User = vaultConnection.Vault.LoggedInUser()

            If _user Is Nothing Then
                Throw New InvalidOperationException("No logged in user.")
            End If

            Me.Value.Set(context, _user)

            If Me.UseValue IsNot Nothing AndAlso Me.UseValue.Handler IsNot Nothing Then
                Dim variables = New Dictionary(Of String, Object) From {{"User", _user}}
                ' OnCompleted is the completion callback, so the activity completes only after the
                ' handler finishes with the user.
                context.ScheduleDelegate(Me.UseValue, variables, AddressOf OnCompleted)
            Else
                OnCompleted(context)
            End If

        End Sub


    End Class


End Namespace
