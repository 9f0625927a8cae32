' Declares a CAD application context that hosts documents. A context opens, finds and type-checks
' documents, tracks the active document, handles user preferences, login, add-ins and macros, and
' publishes IDocumentContextFeed items to observers. It is also disposable, reports property
' changes and acts as a command factory. IDocumentContextService is itself a context that holds
' several contexts: callers can add, remove, create or destroy them by DocumentContextType and
' look up documents within a given type. IDocumentContextFeed narrows a feed to one that names a
' file.
Imports System.IO
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Public Interface IDocumentContext
    Inherits IDisposable, INotifyPropertyChanged, IObservable(Of IDocumentContextFeed), ICommandFactory

    ''' <summary>
    ''' DisableEvents and EnableEvents form one pair of switches; SuppressNotifications and
    ''' ResumeNotifications further down form a second, separate pair.
    ''' </summary>
    Sub DisableEvents()
    Sub EnableEvents()

    ReadOnly Property ContextService As IDocumentContextService
    ReadOnly Property ActiveDocumentPath As String
    ReadOnly Property ActiveDocumentInfo As IDocumentInfo
    ReadOnly Property ExecutionContext As ICommandExecutionContext

    Event ActiveDocumentChanged As EventHandler(Of ActiveDocChangedEventArgs)
    Event ActiveDocumentChanging As EventHandler(Of EventArgs)
    Event ContextIdle As EventHandler(Of ContextIdleEventArgs)

    ReadOnly Property ContextType As DocumentContextType
    ReadOnly Property ContextName As String

    Function GetDocument(ByVal documentName As String) As IDocument
    ''' <summary>
    ''' ResolveMissingReference returns an IDocument, while ResolveMissingReferencePath returns only
    ''' a path string; both take the parent document and the missing path.
    ''' </summary>
    Function ResolveMissingReference(ByVal parentDocument As IDocument, ByVal missingReferencePath As String) As IDocument
    Function ResolveMissingReferencePath(ByVal parentDocument As IDocument, ByVal missingReferencePath As String) As String

    ReadOnly Property IsSuppressed As Boolean
    Sub SuppressNotifications()
    ''' <summary>
    ''' discardUnsentNotifications defaults to False, so unsent notifications are dropped only when
    ''' the caller passes True.
    ''' </summary>
    Sub ResumeNotifications(Optional ByVal discardUnsentNotifications As Boolean = False)

    Function GetOpenDocuments() As IDocument()

    Function OpenDocument(ByVal documentPath As String) As IDocument

    Function CreateDocumentReader(ByVal documentPath As String) As IDocumentReader

    Function DocumentExists(documentName As String) As Boolean

    Function GetDocumentType(fileName As String) As DocumentType
    Function GetFileExtension(documentType As DocumentType) As String

    ''' <summary>
    ''' Takes the same preference ids as the IDocument members but has no opt argument, and adds a
    ''' string-list getter and setter.
    ''' </summary>
    Function SetUserPreferenceBoolean(ByVal userPref As Integer, ByVal value As Boolean) As Boolean
    Function GetUserPreferenceBoolean(ByVal userPref As Integer) As Boolean
    Function SetUserPreferenceInteger(ByVal userPref As Integer, ByVal value As Integer) As Boolean
    Function GetUserPreferenceInteger(ByVal userPref As Integer) As Integer
    Function SetUserPreferenceDouble(ByVal userPref As Integer, ByVal value As Double) As Boolean
    Function GetUserPreferenceDouble(ByVal userPref As Integer) As Double
    Function SetUserPreferenceString(ByVal userPref As Integer, ByVal value As String) As Boolean
    Function GetUserPreferenceString(ByVal userPref As Integer) As String
    Function SetUserPreferenceStringList(ByVal userPref As Integer, ByVal value As IEnumerable(Of String)) As Boolean
    Function GetUserPreferenceStringList(ByVal userPref As Integer) As IEnumerable(Of String)

    Sub LogIn(ByVal params() As Object)

    Sub LogOut()

    ReadOnly Property IsLoggedIn() As Boolean

    Function LoadAddin(ByVal clsId As String) As Object

    Function GetPreviewBitmapBytes(ByVal documentPath As String) As Byte()

    Sub RunMacro(ByVal macroPath As String, ByVal moduleName As String, ByVal procedureName As String)

    ReadOnly Property ProcessId As Integer

    ''' <summary>
    ''' Returns a FileInfo, so callers should use the returned value rather than the one they passed
    ''' in.
    ''' </summary>
    Function SetCorrectFileExtension(fileInfo As FileInfo) As FileInfo

    Sub ExitApplication()

    Property ReadCachedValues As Boolean
End Interface

''' <summary>
''' Because it inherits IDocumentContext, the service can be used wherever a single context is
''' expected.
''' </summary>
Public Interface IDocumentContextService
    Inherits IDocumentContext

    ReadOnly Property AvailableContexts As IDocumentContext()

    Sub AddContext(context As IDocumentContext)
    Sub RemoveContext(context As IDocumentContext)

    Function GetContext(ByVal contextType As DocumentContextType) As IDocumentContext
    ''' <summary>
    ''' Overloads GetDocument from IDocumentContext by also naming the context type to search.
    ''' </summary>
    Overloads Function GetDocument(ByVal documentName As String, ByVal contextType As DocumentContextType) As IDocument

    Function RequestCreateContext(ByVal contextType As DocumentContextType) As IDocumentContext
    Function RequestDestroyContext(ByVal contextType As DocumentContextType) As Boolean
End Interface

Public Interface IDocumentContextFeed
    Inherits IFeed

    ReadOnly Property FileName As String
End Interface
