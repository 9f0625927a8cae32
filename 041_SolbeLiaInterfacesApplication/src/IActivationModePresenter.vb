''' <summary>
''' Defines the contract used by mode activation presenters.
''' </summary>
''' <remarks>
''' An activation mode presenter activates a license and provides the application
''' with a mechanism for loading settings or opening input documents. A license must
''' be available before a file can be opened.
''' </remarks>
Public Interface IActivationModePresenter
    Inherits IPresenter

    ''' <summary>
    ''' Gets the presenter used to activate the license.
    ''' </summary>
    ReadOnly Property ActivationManager As IActivationManagerPresenter

    ''' <summary>
    ''' Gets a reference to the close command.
    ''' </summary>
    ReadOnly Property CloseCommand As ICommandPresenter

    ''' <summary>
    ''' Gets a value to determine if the license is valid.
    ''' </summary>
    ReadOnly Property LicenseIsValid As Boolean

End Interface
