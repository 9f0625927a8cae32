''' <summary>
''' Describes one pending edit: a parameter path with its old and new values.
''' </summary>
Public Interface IPendingChangePresenter
    Inherits SolbeLia.Interfaces.Application.IPresenter

    ReadOnly Property ParameterPath As String

    ReadOnly Property OldValue As Object

    ReadOnly Property NewValue As Object

End Interface
