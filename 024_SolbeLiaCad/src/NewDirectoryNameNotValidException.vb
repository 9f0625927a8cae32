' Exception that carries the Component it concerns. Each public constructor forwards the message
' and inner exception to the base, then stores the component.
Imports System.Runtime.Serialization

<Serializable()> _
Public Class NewDirectoryNameNotValidException
    Inherits ComponentRelatedException
    Public Sub New(ByVal c As Component)
        MyBase.New()
        Me.Component = c
    End Sub
    Public Sub New(ByVal message As String, ByVal c As Component)
        MyBase.New(message)
        Me.Component = c
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal c As Component)
        MyBase.New(message, innerException)
        Me.Component = c
    End Sub
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Only the base constructor runs here; this constructor assigns no Component itself.
        MyBase.New(info, context)
    End Sub
End Class
