Namespace SolbeLia.Interfaces.Cad

    ''' <summary>
    ''' Raised when a document is in a state that does not allow the operation, such as a configuration
    ''' without a custom property manager.
    ''' </summary>
    <Serializable>
    Public Class InvalidStateException
        Inherits InvalidOperationException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

End Namespace
