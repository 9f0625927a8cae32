Public Enum VariableValueSource
    Manual
    ''' <summary>
    ''' The brackets are needed because Global is a reserved word in Visual Basic.
    ''' </summary>
    [Global]
    Model
    Configuration
    ModelAndConfiguration
    Item
    ItemReference
    Hybrid
End Enum
