''' <summary>
''' Named variable with a settable string value and its expression. It has flags for changes,
''' validity, read-only state, emptiness, existence and edits made by the user.
''' </summary>
Public Interface IVariable

    ReadOnly Property Name As String
    Property Value As String
    ReadOnly Property Expression As String
    ReadOnly Property HasChanges As Boolean
    ReadOnly Property IsValid As Boolean
    ReadOnly Property IsReadOnly As Boolean
    ReadOnly Property IsEmpty As Boolean
    ReadOnly Property Exists As Boolean
    ReadOnly Property IsChangedByUser As Boolean

End Interface
