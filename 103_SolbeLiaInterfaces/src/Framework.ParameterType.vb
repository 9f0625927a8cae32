''' <summary>
''' Kinds of parameter a document can expose; Unknown is zero.
''' </summary>
Public Enum ParameterType


    Unknown = 0

    [String] = 1

    [Boolean] = 2

    DimensionLinear = 3

    DimensionAngular = 4

    DimensionInteger = 5

    UserParameter = 6

End Enum
