' Exception type for CAD-layer failures, such as errors while retrieving features from the data
' adapter; all four constructors forward to System.Exception.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class CadException
    Inherits System.Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
        MyBase.New(Message, InnerException)
    End Sub

    Public Sub New(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
        MyBase.New(Info, Context)
    End Sub

End Class
