Imports System.ComponentModel

''' <summary>
''' Provides methods, properties and events used by a view to
''' interact with the <see cref="IActivationDialogPresenter"/>.
''' </summary>
''' <remarks>
''' The following presenters and commands are not exposed as properties:
''' <list type="bullet">
''' <item>The <see cref="IActivationModePresenter"/> (ActivationMode)</item>
''' <item>The <see cref="IAboutDialogPresenter"/> (AboutDialog)</item>
''' <item>The <see cref="IExceptionDialogPresenter"/> (ExceptionDialog)</item>
''' <item>Command to display the about dialog: <b>DisplayAboutDialog</b></item>
''' <item>Command to display the exception dialog: <b>DisplayExceptionDialog</b></item>
''' <item>Command to close the dialog: <b>CloseCommand</b></item>
''' </list>
''' </remarks>
Public Interface IActivationDialogPresenter
    Inherits IPresenter

    ''' <summary>
    ''' Gets a reference to the presenter used to initiate a license activation sequence.
    ''' </summary>
    ReadOnly Property ActivationManager As IActivationManagerPresenter

    ''' <summary>
    ''' Gets a reference to the command used to close the dialog.
    ''' </summary>
    ReadOnly Property Close As ICommandPresenter


End Interface
