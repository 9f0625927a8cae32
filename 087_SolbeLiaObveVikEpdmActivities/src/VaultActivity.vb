Imports System.Activities
Imports System.ComponentModel
Imports Microsoft.VisualBasic.Activities
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.ObveVik.Activities

''' <summary>
''' Represents an <see cref="VaultActivity">VaultActivity</see> activity.
''' </summary>
<CLSCompliant(False)>
Public Class VaultActivity
    Inherits ObveVikActivityBase

    #Region "Methods"

    ''' <summary>
    ''' Execute the activity.
    ''' </summary>
    Protected Overrides Sub Execute(ByVal context As NativeActivityContext)

        ' A cancelled task returns without completing and without opening the vault.
        Dim implementation = Me.GetObveVik(context)
        If implementation IsNot Nothing AndAlso implementation.IsCancellationRequested Then
            Return
        End If

        MyBase.Execute(context)

        ' Do nothing if disabled.
        If Not Me.IsEnabled.Get(context) Then
            ' A disabled activity completes immediately and never opens the connection.
            Me.OnCompleted(context)
            Return
        End If

        Dim connection = Me.GetVaultConnection(context)

        ' Only a VaultConnection is opened. Any other IEpdmVaultConnection bound to Vault comes
        ' back as Nothing and is left untouched.
        If Not connection Is Nothing Then connection.Open()
    End Sub

    ''' <summary>
    ''' Get the vault connection on which to operate.
    ''' </summary>
    ''' <param name="c">Native activity context.</param>
    ''' <returns>VaultConnection</returns>
    Protected Function GetVaultConnection(ByVal c As NativeActivityContext) As VaultConnection
        ' TryCast gives Nothing instead of throwing when Vault holds another implementation or is
        ' unset.
        Return TryCast(Me.Vault.Get(c), VaultConnection)
    End Function

    #End Region

    #Region "Properties"

    ''' <summary>
    ''' Vault in which to operate.
    ''' </summary>
    ''' <returns>IEpdmVaultConnection</returns>
    <RequiredArgument>
    <Category("Input")>
    <Description("Vault in which to operate.")>
    Public Property Vault As New InArgument(Of IEpdmVaultConnection)(New VisualBasicValue(Of IEpdmVaultConnection)("Vault"))

    #End Region

End Class
