Imports SolbeLia.Interfaces.Application

''' <summary>
''' A feed pushed by an ISelectionManager.
''' </summary>
Public Interface ISelectionManagerFeed
    Inherits IFeed
End Interface
