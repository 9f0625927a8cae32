''' <summary>
''' A document's ownership could not be taken, released or changed. Result is the code the
''' PDMWorks call returned, or -1 when the call itself failed.
''' </summary>
<Serializable>
Public Class OwnershipException
    Inherits Exception

    Private ReadOnly _result As Integer

    Public Sub New(message As String, result As Integer)
        MyBase.New(message)
        _result = result
    End Sub

    Public ReadOnly Property Result As Integer
        Get
            Return _result
        End Get
    End Property
End Class
