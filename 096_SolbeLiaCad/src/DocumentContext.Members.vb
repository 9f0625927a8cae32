Imports System.IO
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The rest of IDocumentContext. A context for a particular CAD system overrides what it supports.
''' </summary>
Partial Public MustInherit Class DocumentContext

    ''' <summary>
    ''' Publishes a feed of one of this context's documents to the context's observers.
    ''' </summary>
    Protected Friend Sub SubmitFeed(ByVal feed As IDocumentContextFeed)
        Me.NotifyOnNext(feed)
    End Sub

    Public Overridable ReadOnly Property ActiveDocumentInfo As IDocumentInfo Implements IDocumentContext.ActiveDocumentInfo
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ExecutionContext As ICommandExecutionContext Implements IDocumentContext.ExecutionContext
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Sub DisableEvents() Implements IDocumentContext.DisableEvents
    End Sub

    Public Overridable Sub EnableEvents() Implements IDocumentContext.EnableEvents
    End Sub

    Private _suppressed As Boolean

    Public ReadOnly Property IsSuppressed As Boolean Implements IDocumentContext.IsSuppressed
        Get
            Return _suppressed
        End Get
    End Property

    Public Overridable Sub SuppressNotifications() Implements IDocumentContext.SuppressNotifications
        _suppressed = True
    End Sub

    Public Overridable Sub ResumeNotifications(Optional ByVal discardUnsentNotifications As Boolean = False) Implements IDocumentContext.ResumeNotifications
        _suppressed = False
    End Sub

    Public Overridable Function ResolveMissingReferencePath(ByVal parentDocument As IDocument, ByVal missingReferencePath As String) As String Implements IDocumentContext.ResolveMissingReferencePath
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceBoolean(ByVal userPref As Integer, ByVal value As Boolean) As Boolean Implements IDocumentContext.SetUserPreferenceBoolean
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceBoolean(ByVal userPref As Integer) As Boolean Implements IDocumentContext.GetUserPreferenceBoolean
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceInteger(ByVal userPref As Integer, ByVal value As Integer) As Boolean Implements IDocumentContext.SetUserPreferenceInteger
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceInteger(ByVal userPref As Integer) As Integer Implements IDocumentContext.GetUserPreferenceInteger
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceDouble(ByVal userPref As Integer, ByVal value As Double) As Boolean Implements IDocumentContext.SetUserPreferenceDouble
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceDouble(ByVal userPref As Integer) As Double Implements IDocumentContext.GetUserPreferenceDouble
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceString(ByVal userPref As Integer, ByVal value As String) As Boolean Implements IDocumentContext.SetUserPreferenceString
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceString(ByVal userPref As Integer) As String Implements IDocumentContext.GetUserPreferenceString
        Throw New NotImplementedException
    End Function

    Public Overridable Function SetUserPreferenceStringList(ByVal userPref As Integer, ByVal value As IEnumerable(Of String)) As Boolean Implements IDocumentContext.SetUserPreferenceStringList
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetUserPreferenceStringList(ByVal userPref As Integer) As IEnumerable(Of String) Implements IDocumentContext.GetUserPreferenceStringList
        Throw New NotImplementedException
    End Function

    Public Overridable Function LoadAddin(ByVal clsId As String) As Object Implements IDocumentContext.LoadAddin
        Throw New NotImplementedException
    End Function

    Public Overridable Function GetPreviewBitmapBytes(ByVal documentPath As String) As Byte() Implements IDocumentContext.GetPreviewBitmapBytes
        Throw New NotImplementedException
    End Function

    Public Overridable Sub RunMacro(ByVal macroPath As String, ByVal moduleName As String, ByVal procedureName As String) Implements IDocumentContext.RunMacro
        Throw New NotImplementedException
    End Sub

    Public Overridable ReadOnly Property ProcessId As Integer Implements IDocumentContext.ProcessId
        Get
            Return 0
        End Get
    End Property

    Public Overridable Function SetCorrectFileExtension(ByVal fileInfo As FileInfo) As FileInfo Implements IDocumentContext.SetCorrectFileExtension
        Return fileInfo
    End Function

    Public Overridable Sub ExitApplication() Implements IDocumentContext.ExitApplication
        Throw New NotImplementedException
    End Sub

    Public Overridable Property ReadCachedValues As Boolean Implements IDocumentContext.ReadCachedValues

    ''' <summary>
    ''' A reader that reads the document at the path from this context and reports its feeds.
    ''' </summary>
    Public Overridable Function CreateDocumentReader(ByVal documentPath As String) As IDocumentReader Implements IDocumentContext.CreateDocumentReader
        Return New ContextDocumentReader(CType(GetDocument(documentPath), Document))
    End Function

    ''' <summary>
    ''' Reads the document through its own Read (configurations, references, properties).
    ''' </summary>
    Private Class ContextDocumentReader
        Inherits DocumentReader

        Public Sub New(ByVal document As Document)
            MyBase.New(document)
        End Sub

        Public Overrides Function Read(ByVal cancellationToken As Threading.CancellationToken, ByVal featureCallback As Func(Of IFeature, Boolean), Optional ByVal doInvoke As Boolean = True) As IDocument
            Return Document.Read(cancellationToken)
        End Function
    End Class

    Public Overridable Function CreateCommand(ByVal info As Command) As CommandImplementation Implements ICommandFactory.CreateCommand
        Throw New NotImplementedException
    End Function
End Class
