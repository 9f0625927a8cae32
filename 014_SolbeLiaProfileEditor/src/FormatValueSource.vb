''' <summary>
''' Enumeration representing the source of the value to format.
''' </summary>
Public Enum FormatValueSource
    ''' <summary>
    ''' The value displayed to the user.
    ''' </summary>
    Value

    ''' <summary>
    ''' The value of the variable before any classification or list property is applied.
    ''' </summary>
    ValueSource
End Enum
