''' <summary>
''' Provides temporary storage during and between execution of process commands.
''' </summary>
Public Interface ICommandExecutionContext

    ''' <summary>
    ''' Gets or sets the document name of the active document.
    ''' </summary>
    Property ActiveDocumentName As String

    ''' <summary>
    ''' Increases the stack level by 1.
    ''' </summary>
    Sub PushContext()

    ''' <summary>
    ''' Decreases the stack level by 1.
    ''' </summary>
    Sub PopContext()
    ''' <summary>
    ''' Remove returns a Boolean, so callers can tell whether a key was actually removed.
    ''' </summary>
    Function ContainsKey(key As String) As Boolean
    Function Remove(key As String) As Boolean
    Sub Clear()

End Interface
