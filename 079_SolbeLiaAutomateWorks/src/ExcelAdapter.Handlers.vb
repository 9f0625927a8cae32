Partial Public Class ExcelAdapter

    ''' <summary>
    ''' The Excel events reach this adapter through the WithEvents field, whose Handles clauses attach
    ''' when the connection is made; nothing more is attached here.
    ''' </summary>
    Private Sub AddHandlers()
    End Sub

    ''' <summary>
    ''' The handlers leave with the connection, when the WithEvents field is cleared.
    ''' </summary>
    Private Sub RemoveHandlers()
    End Sub

End Class
