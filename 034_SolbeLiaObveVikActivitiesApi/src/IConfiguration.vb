''' <summary>
''' A named configuration that also inherits IVariableSource.
''' </summary>
Public Interface IConfiguration
    Inherits IVariableSource

    ReadOnly Property Name As String

End Interface
