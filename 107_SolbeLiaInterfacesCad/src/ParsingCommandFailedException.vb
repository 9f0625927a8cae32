''' <summary>
'''  Represents error occurred when command cannot be parsed. 
''' </summary>
<Serializable>
Public Class ParsingCommandFailedException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    ''' <summary>
    ''' Deserialization constructor that lets the Serializable exception be rebuilt from stored
    ''' data.
    ''' </summary>
    Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Adds no state of its own, so only the base exception data is written.
    ''' </summary>
    Public Overrides Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class
