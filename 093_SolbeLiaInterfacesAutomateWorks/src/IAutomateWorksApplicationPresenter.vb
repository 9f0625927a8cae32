''' <summary>
''' The AutomateWorks application window presenter; the application views represent it.
''' </summary>
Public Interface IAutomateWorksApplicationPresenter
    Inherits Application.IApplicationPresenter

End Interface
