' Application presenter that adds connection status.
Imports SolbeLia.Interfaces.Application

Public Interface IObveVikApplicationPresenter
    Inherits IApplicationPresenter
    ReadOnly Property ConnectionStatus() As IConnectionStatusPresenter
End Interface
