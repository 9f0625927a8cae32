' Base for PDM commands that serializes the Vault argument required by IPdmCommand and reports
' Nothing as the command value.
Imports SolbeLia.ObveVik.Activities.Api.ApiDescriptions
Imports System.Runtime.Serialization

<DataContract()>
Public MustInherit Class PdmCommand
    Inherits Command
    Implements IPdmCommand

    <CommandArgument(True)>
    <DataMember>
    Public Property Vault As String Implements IPdmCommand.Vault

    Public Overrides ReadOnly Property Value() As Object
        Get
            Return Nothing
        End Get
    End Property
End Class
