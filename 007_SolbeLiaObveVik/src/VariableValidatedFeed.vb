' Feed that carries a variable proxy and its variable source, together with a message and a
' source, and is raised with trace level Off.
Namespace SolbeLia.ObveVik

Public Class VariableValidatedFeed
    Inherits SolbeLia.Library.FeedBase


    Friend Sub New(message As String, source As String, variableSource As VariableSource, variable As VariableProxy)
        MyBase.New(message, source, System.Diagnostics.TraceLevel.Off)
        _VariableSource = variableSource
        _Variable = variable
    End Sub

    Public ReadOnly Property VariableSource As VariableSource

    Public ReadOnly Property Variable As VariableProxy
End Class

End Namespace
