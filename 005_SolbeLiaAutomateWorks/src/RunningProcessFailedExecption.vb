' Exception thrown when a started executable exits with a non-zero code; it carries only a message
' and adds no serialized fields of its own.
Imports System.Runtime.Serialization

<Serializable()>
Public Class RunningProcessFailedExecption
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub GetObjectData(info As SerializationInfo, context As StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub
End Class
