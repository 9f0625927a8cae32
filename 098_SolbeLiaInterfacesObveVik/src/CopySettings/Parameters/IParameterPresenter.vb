' A parameter definition with an Id, a display Name, a ParameterName and FeatureName, a read-only
' ParameterPath and a project-specific flag.
Namespace CopySettings.Parameters
Public Interface IParameterPresenter
    Inherits Application.IPresenter
    ReadOnly Property Id() As String
    Property Name() As String
    Property ParameterName() As String
    Property FeatureName() As String
    ReadOnly Property ParameterPath() As String
    Property IsProjectSpecific() As Boolean
End Interface
End Namespace
