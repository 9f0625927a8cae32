Imports System.Runtime.Serialization

<DataContract()>
Public MustInherit Class JobExecutionCommandInfo
    Inherits CommandInfo

    Protected Sub New()
    End Sub

End Class
