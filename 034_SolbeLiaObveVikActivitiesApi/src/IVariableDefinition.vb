''' <summary>
''' Profile section with an inherited Id that adds a read-only name and description.
''' </summary>
Public Interface IVariableDefinition
    Inherits IProfileSection

    ReadOnly Property Name As String
    ReadOnly Property Description As String

End Interface
