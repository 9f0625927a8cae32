' Exception type that carries only a message and adds no data of its own.
Namespace SolbeLia.ObveVik
Public Class DocumentSaveFailedException
    Inherits Exception

#Region "Constructors"
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
#End Region
End Class
End Namespace
