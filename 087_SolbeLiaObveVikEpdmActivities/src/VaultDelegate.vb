Imports SolbeLia.ObveVik.Activities.Api
Imports System.Activities

''' <summary>
''' Delegate body that receives the opened vault connection through its Vault argument.
''' </summary>
Public Class VaultDelegate
    Inherits ActivityDelegate

    ''' <summary>
    ''' EPDM vault.
    ''' </summary>
    ''' <value>Inputs: EPDM vault</value>
    Public Property Vault As DelegateInArgument(Of IEpdmVaultConnection)

End Class
