Imports SolbeLia.Interfaces.Application

''' <summary>
''' The bill of materials group of the table view; the view that represents it is chosen by this type.
''' </summary>
Public Interface IBomGroupPresenter
    Inherits IPresenter
End Interface
