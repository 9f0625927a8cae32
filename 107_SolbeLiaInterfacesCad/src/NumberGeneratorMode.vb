''' <summary>
''' Chooses whether all items share one generated value or each item gets a new one.
''' </summary>
Public Enum NumberGeneratorMode
    SingleValueForAll
    NewValueForEach
End Enum
