''' <summary>
''' Three update modes; None is zero, so an unset value means None.
''' </summary>
Public Enum RicherTextBoxValueUpdateMode
    None
    LostFocus
    Always
End Enum
