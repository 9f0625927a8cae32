' Lets a source publish its variables as a sequence of VariableProxy objects.
Namespace SolbeLia.ObveVik.Api
    Partial Public Interface IVariableSource
        ReadOnly Property Variables As IEnumerable(Of VariableProxy)
    End Interface
End Namespace
