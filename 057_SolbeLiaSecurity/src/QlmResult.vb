''' <summary>
''' One parsed reply of the QLM license server: success, and the result text or the error text.
''' </summary>
Friend Class QlmResult
    Public ReadOnly Success As Boolean
    Public ReadOnly Message As String

    Public Sub New(success As Boolean, message As String)
        Me.Success = success
        Me.Message = message
    End Sub
End Class
