Imports System.Runtime.Serialization

<DataContract()>
Public MustInherit Class RunCommandInfo
    Inherits CommandInfo

    Protected Sub New()
    End Sub

End Class
