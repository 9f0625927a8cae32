''' <summary>
''' A list option whose text the user may edit, when IsEditable is set, beyond the listed items.
''' </summary>
Public Interface ICustomListOption
    Property IsEditable As Boolean
    Property TextValue As String
End Interface
