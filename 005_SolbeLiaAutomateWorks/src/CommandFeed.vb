Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

''' <summary>
''' A feed about one command of a run.
''' </summary>
Public MustInherit Class CommandFeed
    Inherits FeedBase

    Private ReadOnly _command As Command

    Protected Sub New(message As String, source As Object, info As Command, level As TraceLevel)
        MyBase.New(message, source, level)
        _command = info
    End Sub

    Public ReadOnly Property Command As Command
        Get
            Return _command
        End Get
    End Property

End Class
