''' <summary>
''' Gives the parameter names allowed for a named feature.
''' </summary>
Public Interface IParameterNameService

    Function GetValidParameterNames(ByVal featureName As String) As String()

End Interface
