Namespace Global.SolbeLia.Interfaces.Application

    ''' <summary>
    ''' An error whose message is written for the user, who is shown it as it stands.
    ''' </summary>
    <Serializable>
    Public Class UserFriendlyException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
