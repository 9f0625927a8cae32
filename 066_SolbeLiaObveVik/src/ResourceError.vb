''' <summary>
''' Records one resource failure as a description and an optional causing exception, both read-only;
''' with the one-argument constructor, Exception stays Nothing.
''' </summary>
Public Class ResourceError
    Public Sub New(description As String)
        _description = description
    End Sub
    Public Sub New(description As String, ex As Exception)
        _description = description
        _exception = ex
    End Sub

    Private _exception As Exception
    Public ReadOnly Property Exception As Exception
        Get
            Return _exception
        End Get
    End Property

    Private _description As String
    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

End Class
