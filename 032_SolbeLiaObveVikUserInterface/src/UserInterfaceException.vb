' Exception type for user interface errors, with the message, inner-exception and serialization
' constructors, each passing its arguments straight to System.Exception.
Imports System.Runtime.Serialization

#Region " Class UserInterfaceException "

''' <summary>
''' The Serializable attribute together with the SerializationInfo constructor lets a serialized
''' instance be rebuilt.
''' </summary>
<Serializable()> _
Public Class UserInterfaceException : Inherits System.Exception

#Region " Methods "

#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As System.Exception)
        MyBase.New(Message, InnerException)
    End Sub

    ' This constructor is needed for serialization.
    Public Sub New(ByVal Info As SerializationInfo, ByVal Context As StreamingContext)
        MyBase.New(Info, Context)
    End Sub

#End Region

#End Region

End Class

#End Region
