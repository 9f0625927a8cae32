''' <summary>
''' Identifies an activity by two read-only strings, an Id and a Name.
''' </summary>
Public Interface IActivity
    ReadOnly Property Id As String
    ReadOnly Property Name As String
End Interface
