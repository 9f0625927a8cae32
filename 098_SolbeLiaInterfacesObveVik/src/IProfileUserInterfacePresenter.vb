''' <summary>
''' The root of the user interface that a profile defines for a document manager mode.
''' </summary>
Public Interface IProfileUserInterfacePresenter
    Inherits Application.IPresenter
End Interface
