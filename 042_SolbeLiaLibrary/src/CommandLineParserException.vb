Imports System.Runtime.Serialization

''' <summary>
''' Base of the errors raised while a command line is parsed or applied to settings.
''' </summary>
<Serializable>
Public Class CommandLineParserException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
