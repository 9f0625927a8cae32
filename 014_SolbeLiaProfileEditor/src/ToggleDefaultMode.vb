''' <summary>
''' Enumeration of the mode when using a ToggleInputSection: no default value, default value is unchecked or default is checked.
''' </summary>
Public Enum ToggleDefaultMode

    ''' <summary>
    ''' Undefined mode.
    ''' </summary>
    None

    ''' <summary>
    ''' Default is unchecked.
    ''' </summary>
    Unchecked

    ''' <summary>
    ''' Default is checked.
    ''' </summary>
    Checked
End Enum
