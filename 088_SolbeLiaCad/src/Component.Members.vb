Partial Public Class Component

    ''' <summary>
    ''' The parameter of the parameter source (the referenced feature, else the referenced document)
    ''' for a path, in a configuration or, with Nothing, for all configurations.
    ''' </summary>
    Private Function SourceParameter(ByVal parameterPath As String, ByVal configuration As Configuration) As Interfaces.IParameter
        If ReferencedFeature IsNot Nothing Then
            Return ReferencedFeature(parameterPath, configuration)
        End If
        Return CType(ReferencedDocument(parameterPath, configuration), Interfaces.IParameter)
    End Function
End Class
