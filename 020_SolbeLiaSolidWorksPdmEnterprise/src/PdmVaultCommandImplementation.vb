Imports System.Threading
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Base of the PDM commands: the vault the command names, reached through its local view.
''' Subclasses call MyBase.Execute first.
''' </summary>
Public MustInherit Class PdmVaultCommandImplementation(Of T As {Command, IPdmCommand})
    Inherits TypedCommandImplementation(Of T)

    Private _vault As Vault

    Protected Sub New(info As T)
        MyBase.New(info)
    End Sub

    <CLSCompliant(False)>
    Public ReadOnly Property Vault As Vault
        Get
            If _vault Is Nothing Then _vault = New Vault(Me.Command.Vault)
            Return _vault
        End Get
    End Property

    Public Overrides Sub Execute(token As CancellationToken)
        token.ThrowIfCancellationRequested()
    End Sub
End Class
