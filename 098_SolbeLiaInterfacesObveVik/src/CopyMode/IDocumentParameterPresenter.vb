' One parameter row in copy mode, addressed by ParameterPath, with an untyped Value plus
' IsContradictory and IsReadOnly flags.
Namespace CopyMode
Public Interface IDocumentParameterPresenter
    Inherits Application.IPresenter
    ReadOnly Property Name() As String
    Property Value() As Object
    ReadOnly Property IsContradictory() As Boolean
    ReadOnly Property IsReadOnly() As Boolean
    ReadOnly Property ParameterPath() As String
End Interface
End Namespace
