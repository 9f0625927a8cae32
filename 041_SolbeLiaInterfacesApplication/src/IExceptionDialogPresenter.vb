''' <summary>
''' Declares properties, commands and events for the exception 
''' handler dialog view.
''' </summary>
Public Interface IExceptionDialogPresenter
    Inherits IPresenter

    ''' <summary>
    ''' Gets the exception message.
    ''' </summary>
    ReadOnly Property Message As String

    ''' <summary>
    ''' Gets the exception stack trace.
    ''' </summary>
    ReadOnly Property StackTrace As String

    ''' <summary>
    ''' Gets a reference to the presenter containing the
    ''' command used to copy the message and stack traces
    ''' to the clipboard.
    ''' </summary>
    ReadOnly Property CopyToClipboardCommand As ICommandPresenter

    ''' <summary>
    ''' Gets a reference to the presenter containing
    ''' the command used to close the dialog.
    ''' </summary>
    ReadOnly Property CloseCommand As ICommandPresenter

End Interface
