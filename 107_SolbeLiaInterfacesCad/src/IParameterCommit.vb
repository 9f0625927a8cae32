''' <summary>
''' A parameter whose value is changed locally and then committed to, or rolled back from, its
''' document.
''' </summary>
Public Interface IParameterCommit
    ReadOnly Property State As ParameterValueState
    Event StateChanged As EventHandler(Of EventArgs)
    ReadOnly Property Exception As Exception

    Sub Invalidate()
    Function Update() As Boolean
    Function Commit() As Boolean
    Function Rollback() As Boolean
End Interface
