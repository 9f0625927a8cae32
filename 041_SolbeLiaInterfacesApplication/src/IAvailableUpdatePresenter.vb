' Contract for a presenter that describes an available update by its version, header and message,
' and exposes three read-only command presenters.
Imports SolbeLia.Interfaces.Security

Public Interface IAvailableUpdatePresenter
    Inherits IPresenter

    ReadOnly Property Version As Version
    ReadOnly Property Header As String
    ReadOnly Property Message As String

    ReadOnly Property UpdateCommand As ICommandPresenter
    ReadOnly Property NotNowCommand As ICommandPresenter
    ReadOnly Property SkipCommand As ICommandPresenter

End Interface
