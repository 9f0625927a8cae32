Namespace SolbeLia.SolidWorks.CadSession

    ''' <summary>
    ''' A reference of the assembly could not be read, for example because its file is missing.
    ''' </summary>
    <Serializable>
    Public Class DocumentReferenceReaderException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

    ''' <summary>
    ''' An error met while iterating the references of an assembly; the error is its inner exception.
    ''' </summary>
    <Serializable>
    Public Class ReferenceIteratorException
        Inherits Exception

        Public Sub New(innerException As Exception)
            MyBase.New(innerException.Message, innerException)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

End Namespace
