' Exposes only the display name of a selected parameter.
Namespace CopySettings.FileNames
Public Interface ISelectedParameterPresenter
    Inherits Application.IPresenter
    ReadOnly Property Name() As String
End Interface
End Namespace
