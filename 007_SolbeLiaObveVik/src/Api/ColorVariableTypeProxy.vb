' Only passes its VariableProxy to the base and declares no further members.
Namespace SolbeLia.ObveVik.Api
Public Class ColorVariableTypeProxy
    Inherits VariableTypeProxy

    Friend Sub New(ByVal variable As VariableProxy)
        MyBase.New(variable)
    End Sub


End Class
End Namespace
