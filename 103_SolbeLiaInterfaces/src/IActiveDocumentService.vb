''' <summary>
''' Interface for managing the active document in the system
''' </summary>
Public Interface IActiveDocumentService

    ''' <summary>
    ''' Activates a document with a given full name
    ''' </summary>
    Sub ActivateDocument(ByVal documentName As String)

    ''' <summary>
    ''' The full path of the active document, if any
    ''' </summary>
    ReadOnly Property ActiveDocumentName As String

    ''' <summary>
    ''' Raised when the active document has changed
    ''' </summary>
    Event ActiveDocumentChanged As EventHandler

    ''' <summary>
    ''' Raises the ActiveDocumentChanged event
    ''' </summary>
    Sub ForceActiveDocumentChanged()

    ''' <summary>
    ''' Raise the events or not
    ''' </summary>
    Property RaiseEvents As Boolean
End Interface
