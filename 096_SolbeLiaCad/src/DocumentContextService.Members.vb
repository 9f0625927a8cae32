Imports System.IO
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The rest of IDocumentContextService. Calls that concern the CAD application go to the CAD
''' session context; with no such context they do nothing and return the type's default.
''' </summary>
Partial Public Class DocumentContextService

    Private ReadOnly Property CadSession As IDocumentContext
        Get
            Return GetContext(DocumentContextType.CadSession)
        End Get
    End Property

    Public Function GetDocument(ByVal documentName As String, ByVal contextType As DocumentContextType) As IDocument Implements IDocumentContextService.GetDocument
        Dim context = GetContext(contextType)
        If context Is Nothing OrElse Not context.DocumentExists(documentName) Then Return Nothing
        Return New DocumentProxy(Me, context.GetDocument(documentName))
    End Function

    ''' <summary>
    ''' Returns the registered context of that type; the service starts no application itself.
    ''' </summary>
    Public Function RequestCreateContext(ByVal contextType As DocumentContextType) As IDocumentContext Implements IDocumentContextService.RequestCreateContext
        Return GetContext(contextType)
    End Function

    Public Function RequestDestroyContext(ByVal contextType As DocumentContextType) As Boolean Implements IDocumentContextService.RequestDestroyContext
        Dim context = GetContext(contextType)
        If context Is Nothing Then Return False
        RemoveContext(context)
        context.Dispose()
        Return True
    End Function

    Public Function CreateDocumentReader(ByVal documentPath As String) As IDocumentReader Implements IDocumentContextService.CreateDocumentReader
        Dim context = GetValidContextFor(documentPath)
        If context Is Nothing Then Throw New IO.FileNotFoundException("No context holds the document.", documentPath)
        Return context.CreateDocumentReader(documentPath)
    End Function

    Public Function CreateCommand(ByVal info As Command) As CommandImplementation Implements ICommandFactory.CreateCommand
        For Each context In AvailableContexts
            Try
                Dim implementation = context.CreateCommand(info)
                If implementation IsNot Nothing Then Return implementation
            Catch ex As NotImplementedException
            End Try
        Next
        Return Nothing
    End Function

    Public ReadOnly Property ActiveDocumentInfo As IDocumentInfo Implements IDocumentContextService.ActiveDocumentInfo
        Get
            For Each context In AvailableContexts
                If context.ActiveDocumentInfo IsNot Nothing Then Return context.ActiveDocumentInfo
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ExecutionContext As ICommandExecutionContext Implements IDocumentContextService.ExecutionContext
        Get
            If CadSession Is Nothing Then Return Nothing
            Return CadSession.ExecutionContext
        End Get
    End Property

    Public Sub DisableEvents() Implements IDocumentContextService.DisableEvents
        For Each context In AvailableContexts
            context.DisableEvents()
        Next
    End Sub

    Public Sub EnableEvents() Implements IDocumentContextService.EnableEvents
        For Each context In AvailableContexts
            context.EnableEvents()
        Next
    End Sub

    Private _suppressed As Boolean

    Public ReadOnly Property IsSuppressed As Boolean Implements IDocumentContextService.IsSuppressed
        Get
            Return _suppressed
        End Get
    End Property

    Public Sub SuppressNotifications() Implements IDocumentContextService.SuppressNotifications
        _suppressed = True
        For Each context In AvailableContexts
            context.SuppressNotifications()
        Next
    End Sub

    Public Sub ResumeNotifications(Optional ByVal discardUnsentNotifications As Boolean = False) Implements IDocumentContextService.ResumeNotifications
        _suppressed = False
        For Each context In AvailableContexts
            context.ResumeNotifications(discardUnsentNotifications)
        Next
    End Sub

    Public Function ResolveMissingReferencePath(ByVal parentDocument As IDocument, ByVal missingReferencePath As String) As String Implements IDocumentContextService.ResolveMissingReferencePath
        For Each context In AvailableContexts
            Try
                Dim path = context.ResolveMissingReferencePath(parentDocument, missingReferencePath)
                If Not String.IsNullOrEmpty(path) Then Return path
            Catch ex As NotImplementedException
            End Try
        Next
        Return Nothing
    End Function

    Public Function SetUserPreferenceBoolean(ByVal userPref As Integer, ByVal value As Boolean) As Boolean Implements IDocumentContextService.SetUserPreferenceBoolean
        Return CadSession IsNot Nothing AndAlso CadSession.SetUserPreferenceBoolean(userPref, value)
    End Function

    Public Function GetUserPreferenceBoolean(ByVal userPref As Integer) As Boolean Implements IDocumentContextService.GetUserPreferenceBoolean
        Return CadSession IsNot Nothing AndAlso CadSession.GetUserPreferenceBoolean(userPref)
    End Function

    Public Function SetUserPreferenceInteger(ByVal userPref As Integer, ByVal value As Integer) As Boolean Implements IDocumentContextService.SetUserPreferenceInteger
        Return CadSession IsNot Nothing AndAlso CadSession.SetUserPreferenceInteger(userPref, value)
    End Function

    Public Function GetUserPreferenceInteger(ByVal userPref As Integer) As Integer Implements IDocumentContextService.GetUserPreferenceInteger
        If CadSession Is Nothing Then Return 0
        Return CadSession.GetUserPreferenceInteger(userPref)
    End Function

    Public Function SetUserPreferenceDouble(ByVal userPref As Integer, ByVal value As Double) As Boolean Implements IDocumentContextService.SetUserPreferenceDouble
        Return CadSession IsNot Nothing AndAlso CadSession.SetUserPreferenceDouble(userPref, value)
    End Function

    Public Function GetUserPreferenceDouble(ByVal userPref As Integer) As Double Implements IDocumentContextService.GetUserPreferenceDouble
        If CadSession Is Nothing Then Return 0
        Return CadSession.GetUserPreferenceDouble(userPref)
    End Function

    Public Function SetUserPreferenceString(ByVal userPref As Integer, ByVal value As String) As Boolean Implements IDocumentContextService.SetUserPreferenceString
        Return CadSession IsNot Nothing AndAlso CadSession.SetUserPreferenceString(userPref, value)
    End Function

    Public Function GetUserPreferenceString(ByVal userPref As Integer) As String Implements IDocumentContextService.GetUserPreferenceString
        If CadSession Is Nothing Then Return Nothing
        Return CadSession.GetUserPreferenceString(userPref)
    End Function

    Public Function SetUserPreferenceStringList(ByVal userPref As Integer, ByVal value As IEnumerable(Of String)) As Boolean Implements IDocumentContextService.SetUserPreferenceStringList
        Return CadSession IsNot Nothing AndAlso CadSession.SetUserPreferenceStringList(userPref, value)
    End Function

    Public Function GetUserPreferenceStringList(ByVal userPref As Integer) As IEnumerable(Of String) Implements IDocumentContextService.GetUserPreferenceStringList
        If CadSession Is Nothing Then Return Nothing
        Return CadSession.GetUserPreferenceStringList(userPref)
    End Function

    Public Function LoadAddin(ByVal clsId As String) As Object Implements IDocumentContextService.LoadAddin
        If CadSession Is Nothing Then Return Nothing
        Return CadSession.LoadAddin(clsId)
    End Function

    Public Function GetPreviewBitmapBytes(ByVal documentPath As String) As Byte() Implements IDocumentContextService.GetPreviewBitmapBytes
        Dim context = GetValidContextFor(documentPath)
        If context Is Nothing Then Return Nothing
        Return context.GetPreviewBitmapBytes(documentPath)
    End Function

    Public Sub RunMacro(ByVal macroPath As String, ByVal moduleName As String, ByVal procedureName As String) Implements IDocumentContextService.RunMacro
        If CadSession IsNot Nothing Then CadSession.RunMacro(macroPath, moduleName, procedureName)
    End Sub

    Public ReadOnly Property ProcessId As Integer Implements IDocumentContextService.ProcessId
        Get
            If CadSession Is Nothing Then Return 0
            Return CadSession.ProcessId
        End Get
    End Property

    Public Function SetCorrectFileExtension(ByVal fileInfo As FileInfo) As FileInfo Implements IDocumentContextService.SetCorrectFileExtension
        For Each context In AvailableContexts
            Try
                Return context.SetCorrectFileExtension(fileInfo)
            Catch ex As NotImplementedException
            End Try
        Next
        Return fileInfo
    End Function

    Public Sub ExitApplication() Implements IDocumentContextService.ExitApplication
        If CadSession IsNot Nothing Then CadSession.ExitApplication()
    End Sub

    Public Property ReadCachedValues As Boolean Implements IDocumentContextService.ReadCachedValues
        Get
            Return CadSession IsNot Nothing AndAlso CadSession.ReadCachedValues
        End Get
        Set(ByVal value As Boolean)
            For Each context In AvailableContexts
                context.ReadCachedValues = value
            Next
        End Set
    End Property
End Class
