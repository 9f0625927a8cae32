''' <summary>
''' Abstract data-contract Command subtype that adds no members of its own.
''' </summary>
<System.Runtime.Serialization.DataContract()>
Public MustInherit Class JobExecutionCommand
    Inherits Command

    Protected Sub New()
        MyBase.New()
    End Sub

End Class
