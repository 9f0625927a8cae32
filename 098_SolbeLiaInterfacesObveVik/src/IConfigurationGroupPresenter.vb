Imports SolbeLia.Interfaces.Application

''' <summary>
''' The configurations group of the table view; the view that represents it is chosen by this type.
''' </summary>
Public Interface IConfigurationGroupPresenter
    Inherits IPresenter
End Interface
