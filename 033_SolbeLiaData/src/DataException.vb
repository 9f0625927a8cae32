' An exception type with no members of its own, whose constructors pass their arguments unchanged
' to Exception.
Imports System.Runtime.Serialization

<Serializable()>
Public Class DataException
    Inherits Exception

    Public Sub New()
        MyBase.new()
    End Sub
    Public Sub New(Message As String)
        MyBase.new(Message)
    End Sub

    Public Sub New(Message As String, InnerException As Exception)

        MyBase.New(Message, InnerException)

    End Sub

    ''' <summary>
    ''' Rebuilds the exception from serialized data during deserialization.
    ''' </summary>
    Public Sub New(Info As SerializationInfo, Context As StreamingContext)
        MyBase.New(Info, Context)
    End Sub
End Class
