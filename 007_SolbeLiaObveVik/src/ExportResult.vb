' Two plain types: a result holding a success flag and an optional exception, and an exception
' that also carries an integer exit code.
Namespace SolbeLia.ObveVik
    Public Class ExportResult
        Public Property Result As Boolean
        Public Property Exception As Exception
    End Class

    Public Class PostProcessException
        Inherits Exception

        ''' <summary>
        ''' Neither constructor sets ExitCode, so it stays 0 unless assigned.
        ''' </summary>
        Public Property ExitCode As Integer

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

    End Class

End Namespace
