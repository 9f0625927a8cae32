' Adapts a running SolidWorks application to the session contract. It wraps one SldWorks object
' and uses it to report the active document, read and write user preferences, run macros, load
' add-ins, and find or open documents. CreateCommand maps command descriptors to their
' implementation classes. Application events are relayed to the base class as feeds. Everything
' goes through the WithEvents SolidWorks field: assigning it attaches the Handles-based callbacks
' at the bottom, and DisableEvents and EnableEvents switch those callbacks off and on by
' reassigning it. The public constructor must get a live SldWorks object, because it reads the
' process id and registers an attribute definition at once.
Imports System.IO
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities.Api
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports Microsoft.Win32
Imports IDocument = SolbeLia.Interfaces.Cad.IDocument

Namespace SolbeLia.SolidWorks.CadSession

  Public Class DocumentContext
    Inherits SolbeLia.SolidWorks.Common.DocumentContext
    Implements SolbeLia.ObveVik.Activities.Api.ICadSession

#Region "Types"

    ''' <summary>
    ''' Plain settings holder for searching referencing documents: a search mode and whether
    ''' subfolders are included. It has no logic and checks nothing.
    ''' </summary>
    Public Class ReferencingDocumentsConfiguration
#Region "Enum SearchMode"

      Public Enum SearchMode
        FileName
        Reference
      End Enum

#End Region

      ''' <summary>
      ''' No initializer, so a new instance starts in FileName mode, the enum's first member (value
      ''' 0).
      ''' </summary>
      Private _searchMode As SearchMode
      Public Property Mode() As SearchMode
        Get
          Return Me._searchMode
        End Get
        Set(value As SearchMode)
          Me._searchMode = value
        End Set
      End Property

      Private _searchSubfolders As Boolean = False
      Public Property SearchSubfolders() As Boolean
        Get
          Return _searchSubfolders
        End Get
        Set(value As Boolean)
          _searchSubfolders = value
        End Set
      End Property
    End Class

    ''' <summary>
    ''' Immutable record of a single file name, created only inside this class and kept in the
    ''' _loadOperations queue.
    ''' </summary>
    Private Class LoadOperation

      Private _fileName As String

      Friend Sub New(fileName As String)
        _fileName = fileName
      End Sub

      Public ReadOnly Property FileName As String
        Get
          Return _fileName
        End Get
      End Property
    End Class
#End Region ' Types

    ''' <summary>
    ''' Initializes a new instance of the DocumentContext class.
    ''' </summary>
    ''' <param name="solidWorks">SolidWorks application object.</param>
    ''' <param name="contextService">Document context service.</param>
    <CLSCompliant(False)>
    Public Sub New(solidWorks As SldWorks, contextService As SolbeLia.Interfaces.Cad.IDocumentContextService)
      ' The base constructor runs first with the context service, so base state exists before the
      ' SolidWorks object is checked or stored.
      MyBase.New(contextService)
      If solidWorks Is Nothing Then
        Throw New ArgumentNullException("solidWorks")
      End If
      ' This assigns the WithEvents property, and that assignment wires every Handles SolidWorks.*
      ' callback in this class to the new application object.
      Me.SolidWorks = solidWorks
      ' The process id is captured now so that ExitApplication can still find and wait for the
      ' process after the COM object stops responding.
      _processId = solidWorks.GetProcessID()
      ' Must come after the assignment above, because DefineAttribute calls straight through the
      ' _solidWorks backing field.
      DefineAttribute()
    End Sub

    ''' <summary>
    ''' Leaves SolidWorks as Nothing, so the members that check for it return Nothing or throw
    ''' InvalidOperationException instead of reaching the application.
    ''' </summary>
    Private Sub New(contextService As SolbeLia.Interfaces.Cad.IDocumentContextService)
      MyBase.New(contextService)
    End Sub

    ''' <summary>
    ''' Set once by the public constructor. It stays 0 when the private constructor is used.
    ''' </summary>
    Private _processId As Integer
    Public Overrides ReadOnly Property ProcessId() As Integer
      Get
        Return _processId
      End Get
    End Property

    ''' <summary>
    ''' SolidWorks application object.
    ''' </summary>
    Friend WithEvents SolidWorks As SldWorks
    ''' <summary>
    ''' Attribute definition registered in DefineAttribute and cleared in Dispose. Exposed to the
    ''' rest of the assembly through AttributeDefinition.
    ''' </summary>
    Private _attributeDefinition As AttributeDef

    Public Overrides ReadOnly Property ContextType As DocumentContextType
      Get
        Return DocumentContextType.CadSession
      End Get
    End Property

    Private _loadOperations As New Queue(Of LoadOperation)

    ''' <summary>
    ''' Returns Nothing when there is no application or no active document. Otherwise it returns the
    ''' file path of the document being edited, or a title-based name when that document has never
    ''' been saved.
    ''' </summary>
    Public Overrides ReadOnly Property ActiveDocumentPath As String
      Get
        If Me._solidWorks Is Nothing Then
          Return Nothing
        End If
        If Me._solidWorks.ActiveDoc Is Nothing Then
          Return Nothing
        End If
        Dim doc As ModelDoc2
        doc = Me._solidWorks.ActiveDoc

        ' When an assembly is active, the document currently being edited in context (for example
        ' a part edited inside the assembly) is reported instead of the assembly itself.
        If TypeOf doc Is AssemblyDoc Then
          doc = DirectCast(doc, AssemblyDoc).GetEditTarget()
        End If
        Dim path As String = doc.GetPathName()
        ' An unsaved document has an empty path name, so its title is used instead. For example, a
        ' part titled Part1 yields Part1.SLDPRT, while a title that already has an extension is
        ' returned unchanged. Document types other than part, assembly or drawing get no
        ' extension.
        If String.IsNullOrEmpty(path) Then
          path = doc.GetTitle()
          If String.IsNullOrEmpty(
              System.IO.Path.GetExtension(path)
              ) Then
            Select Case doc.GetType
              Case swDocumentTypes_e.swDocPART
                path &= ".SLDPRT"
              Case swDocumentTypes_e.swDocASSEMBLY
                path &= ".SLDASM"
              Case swDocumentTypes_e.swDocDRAWING
                path &= ".SLDDRW"
            End Select
          End If
        End If
        Return path
      End Get
    End Property

    ''' <summary>
    ''' Resolves the active document the same way ActiveDocumentPath does and bundles its path,
    ''' title and kind into a new DocumentInfo. Returns Nothing when there is no application or no
    ''' active document.
    ''' </summary>
    Public Overrides ReadOnly Property ActiveDocumentInfo As SolbeLia.Interfaces.Cad.IDocumentInfo
      Get
        Dim path As String = String.Empty
        Dim name As String = String.Empty
        ' Stays at the enum's default value when the document is not a part, assembly or drawing.
        Dim type As SolbeLia.Interfaces.Cad.DocumentType = Nothing

        If Me._solidWorks Is Nothing Then
          Return Nothing
        End If
        If Me._solidWorks.ActiveDoc Is Nothing Then
          Return Nothing
        End If
        Dim doc As ModelDoc2
        doc = Me._solidWorks.ActiveDoc

        If TypeOf doc Is AssemblyDoc Then
          doc = DirectCast(doc, AssemblyDoc).GetEditTarget()
        End If
        path = doc.GetPathName()
        name = doc.GetTitle
        Select Case doc.GetType
          Case swDocumentTypes_e.swDocPART
            type = SolbeLia.Interfaces.Cad.DocumentType.Part ' DocumentType.Part
          Case swDocumentTypes_e.swDocASSEMBLY
            type = SolbeLia.Interfaces.Cad.DocumentType.Assembly ' DocumentType.Assembly
          Case swDocumentTypes_e.swDocDRAWING
            type = SolbeLia.Interfaces.Cad.DocumentType.Drawing ' DocumentType.Drawing
        End Select
        ' Only path gets the title fallback and the extension. name keeps the raw title, so an
        ' unsaved part gives path Part1.SLDPRT and name Part1.
        If String.IsNullOrEmpty(path) Then
          path = name
          If String.IsNullOrEmpty(
            System.IO.Path.GetExtension(path)
            ) Then
            Select Case doc.GetType
              Case swDocumentTypes_e.swDocPART
                path &= ".SLDPRT"
              Case swDocumentTypes_e.swDocASSEMBLY
                path &= ".SLDASM"
              Case swDocumentTypes_e.swDocDRAWING
                path &= ".SLDDRW"
            End Select
          End If
        End If
        Dim info As SolbeLia.Interfaces.Cad.IDocumentInfo
        info = New SolbeLia.Interfaces.Cad.DocumentInfo(path, name, type)
        Return info
      End Get
    End Property

    ''' <summary>
    ''' Setting the WithEvents property to Nothing detaches all Handles callbacks. Writing the
    ''' backing field straight afterwards keeps the application reference, so the session stays
    ''' usable while no events are received.
    ''' </summary>
    Public Overrides Sub DisableEvents()
      Dim application As SldWorks = Me._solidWorks
      If application Is Nothing = False Then
        Me.SolidWorks = Nothing
        Me._solidWorks = application
      End If
    End Sub

    ''' <summary>
    ''' Reassigning the WithEvents property with the stored reference re-attaches every Handles
    ''' callback. Does nothing when no application is held.
    ''' </summary>
    Public Overrides Sub EnableEvents()
      Dim application As SldWorks = Me._solidWorks
      If application Is Nothing = False Then
        Me.SolidWorks = application
      End If
    End Sub

    Friend ReadOnly Property AttributeDefinition As AttributeDef
      Get
        Return _attributeDefinition
      End Get
    End Property

    ''' <summary>
    ''' Gets the value of the user preference associated with user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to get.</param>
    ''' <returns>The value of the user preference associated with user preference.</returns>
    Public Overrides Function GetUserPreferenceBoolean(userPref As Integer) As Boolean
      Return Me._solidWorks.GetUserPreferenceToggle(userPref)
    End Function

    ''' <summary>
    ''' Sets the value of the specified user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to set.</param>
    ''' <param name="value">The value to which the user preference is set.</param>
    ''' <returns>True if the function succeeds, false if it fails.</returns>
    Public Overrides Function SetUserPreferenceBoolean(userPref As Integer, value As Boolean) As Boolean
      ' Returns True in every case. The toggle setter's outcome is not inspected, unlike the
      ' integer, double and string setters, which pass the API result through.
      Me._solidWorks.SetUserPreferenceToggle(userPref, value)
      Return True
    End Function

    ''' <summary>
    ''' Gets the value of the user preference associated with user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to get.</param>
    ''' <returns>The value of the user preference associated with user preference.</returns>
    Public Overrides Function GetUserPreferenceInteger(userPref As Integer) As Integer
      Return Me._solidWorks.GetUserPreferenceIntegerValue(userPref)
    End Function

    ''' <summary>
    ''' Sets the value of the specified user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to set.</param>
    ''' <param name="value">The value to which the user preference is set.</param>
    ''' <returns>True if the function succeeds, false if it fails.</returns>
    Public Overrides Function SetUserPreferenceInteger(userPref As Integer, value As Integer) As Boolean
      ' Passes through the Boolean that the application returns for this preference id. No id or
      ' range checking is done here.
      Return Me._solidWorks.SetUserPreferenceIntegerValue(userPref, value)
    End Function

    ''' <summary>
    ''' Gets the value of the user preference associated with user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to get.</param>
    ''' <returns>The value of the user preference associated with user preference.</returns>
    Public Overrides Function GetUserPreferenceDouble(userPref As Integer) As Double
      Return Me._solidWorks.GetUserPreferenceDoubleValue(userPref)
    End Function

    ''' <summary>
    ''' Sets the value of the specified user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to set.</param>
    ''' <param name="value">The value to which the user preference is set.</param>
    ''' <returns>true if the method succeeds; false otherwise.</returns>
    Public Overrides Function SetUserPreferenceDouble(userPref As Integer, value As Double) As Boolean
      Return Me._solidWorks.SetUserPreferenceDoubleValue(userPref, value)
    End Function

    ''' <summary>
    ''' Gets the value of the user preference associated with user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to get.</param>
    ''' <returns>The value of the user preference associated with user preference.</returns>
    Public Overrides Function GetUserPreferenceString(userPref As Integer) As String
      Return Me._solidWorks.GetUserPreferenceStringValue(userPref)
    End Function

    ''' <summary>
    ''' Sets the value of the specified user preference.
    ''' </summary>
    ''' <param name="userPref">Integer value corresponding to the user preference to set.</param>
    ''' <param name="value">The value to which the user preference is set.</param>
    ''' <returns>true if the method succeeds; false otherwise.</returns>
    Public Overrides Function SetUserPreferenceString(userPref As Integer, value As String) As Boolean
      Return Me._solidWorks.SetUserPreferenceStringValue(userPref, value)
    End Function

    ''' <summary>
    ''' Exits SolidWorks application.
    ''' </summary>
    Public Overrides Sub ExitApplication()
      ' Exits the application, then blocks for up to five seconds until the captured process ends,
      ' so callers normally find the process gone when this returns.
      If Me._solidWorks Is Nothing Then
        Throw New InvalidOperationException("SolidWorks == NULL")
      End If
      Try
        Me._solidWorks.ExitApp()
      Catch ex As Exception
        ' A failure in ExitApp is only traced, and the wait below still runs, because the process
        ' may be shutting down anyway.
        Trace.TraceError("Failed to exit SolidWorks: " & ex.Message)
      End Try

      ' wait for SolidWorks process to exit:

      Try
        ' GetProcessById throws when no process has that id, for instance because it has already
        ' ended. The catch below swallows that. WaitForExit(5000) returns after at most 5000 ms
        ' whether or not the process has ended.
        Using proc As Process = Process.GetProcessById(Me.ProcessId)
          If proc Is Nothing = False And Not proc.HasExited Then
            proc.WaitForExit(5000)
          End If
        End Using
      Catch ex As Exception
        ' ignore exception thrown when process does not exist:
      End Try
    End Sub

    Public Overrides Function GetPreviewBitmapFile(documentPath As String, configurationName As String, outputFileName As String) As Boolean
      Return Me.SolidWorks.GetPreviewBitmapFile(documentPath, configurationName, outputFileName)
    End Function

    Public Overrides Sub RunMacro(macroPath As String, moduleName As String, procedureName As String)
      ' The file is checked first so that a missing macro raises FileNotFoundException before the
      ' application is involved.
      If System.IO.File.Exists(macroPath) = False Then
        Throw New FileNotFoundException("Macro file not found: " & macroPath, macroPath)
      End If
      Dim errorCode As Integer
      ' Runs the given module and procedure with option value 0. The API reports failure through
      ' its return value, with the reason in the errorCode out parameter.
      If Me._solidWorks.RunMacro2(macroPath, moduleName, procedureName, 0, errorCode) = False Then
        Dim message As String
        message = System.Enum.GetName(GetType(swRunMacroError_e), errorCode)
        ' The enum member name is reduced to the text after its first underscore, so a name such
        ' as swRunMacroError_X becomes X. The numeric code is also carried on the exception.
        message = message.Substring(message.IndexOf("_"c) + 1)
        Throw New RunningMacroFailedException("Running macro failed: " & message, errorCode)
      End If
    End Sub

    Public Overrides Function LoadAddin(clsId As String) As Object
      ' Doubled braces are literal braces in String.Format, so clsId abc gives the key
      ' CLSID\{abc}\InprocServer32 under HKEY_CLASSES_ROOT, opened read-only.
      Dim key As String = String.Format("CLSID\{{{0}}}\InprocServer32", clsId)
      Using regKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(key, False)
        If regKey Is Nothing Then
          Throw New ArgumentException("Add-in class is not registered: " & clsId, "clsId")
        End If
        ' CodeBase holds the assembly location as a file URI. LocalPath turns it into an ordinary
        ' local path, which is then checked on disk before the load is attempted.
        Dim fileName As String = New Uri(regKey.GetValue("CodeBase")).LocalPath
        If File.Exists(fileName) Then
          Dim result As swLoadAddinError_e
          result = _solidWorks.LoadAddIn(fileName)
          ' An add-in that is already loaded counts as success. In both cases the add-in object is
          ' looked up by the class id wrapped in braces.
          If result = swLoadAddinError_e.swSuccess OrElse result = swLoadAddinError_e.swAddinAlreadyLoaded Then
            Return _solidWorks.GetAddInObject(String.Format("{{{0}}}", clsId))
          End If
          ' Any other load result is raised with the result code included in the message and on
          ' the exception.
          Throw New AddinLoadFailedException(String.Format("Loading add-in failed, reason: {0}", result), result)
        Else
          Throw New FileNotFoundException("Add-in file not found: " & fileName, fileName)
        End If
      End Using
    End Function

    ''' <summary>
    ''' Defines and registers a named attribute with one string parameter called Data on the
    ''' application. The public constructor calls this, and the result is reachable through
    ''' AttributeDefinition.
    ''' </summary>
    Private Sub DefineAttribute()
      _attributeDefinition = DirectCast(_solidWorks.DefineAttribute("pubCWData"), AttributeDef)
      _attributeDefinition.AddParameter("Data", swParamType_e.swParamTypeString, 0.0, 0)
      _attributeDefinition.Register()
    End Sub

    Private Function LaunchSolidWorks() As SldWorks
      Return Activator.CreateInstance(GetType(SldWorks))
    End Function

    ''' <summary>
    ''' Returns a document's full path, or its title when the path is empty. An extension from
    ''' GetFileExtension is appended whenever the result has no directory part.
    ''' </summary>
    Friend Function GetPathNameOrTitle(doc As ModelDoc2) As String
      Dim path As String = doc.GetPathName()
      If String.IsNullOrEmpty(path) = True Then
        path = doc.GetTitle()
      End If
      ' For example, title Part1 has no directory part, so the part extension is appended, while a
      ' saved path such as C:\a\b.SLDPRT is left as it is.
      If String.IsNullOrEmpty(System.IO.Path.GetDirectoryName(path)) = True Then
        Select Case doc.GetType
          Case swDocumentTypes_e.swDocPART
            path &= GetFileExtension(DocumentType.Part)
          Case swDocumentTypes_e.swDocASSEMBLY
            path &= GetFileExtension(DocumentType.Assembly)
          Case swDocumentTypes_e.swDocDRAWING
            path &= GetFileExtension(DocumentType.Drawing)
        End Select
      End If
      Return path
    End Function

    ''' <summary>
    ''' Walks the application's open documents from GetFirstDocument through GetNext until it
    ''' reaches Nothing, and wraps each one through GetDocument. The order follows the application's
    ''' own list.
    ''' </summary>
    Public Overrides Function GetOpenDocuments() As IDocument()
      Dim items As New List(Of IDocument)
      Dim doc As ModelDoc2
      doc = Me.SolidWorks.GetFirstDocument
      Do Until doc Is Nothing
        Dim path As String = Me.GetPathNameOrTitle(doc)
        ' GetDocument throws FileNotFoundException when the application cannot match the name.
        ' That exception is not caught here, so one unmatched document ends the whole call.
        Dim document As Global.SolbeLia.Interfaces.Cad.IDocument = Me.GetDocument(path)
        If document Is Nothing = False Then
          items.Add(document)
        End If
        doc = doc.GetNext
      Loop
      Return items.ToArray()
    End Function

    ''' <summary>
    ''' Opens the specified document as a normal document.
    ''' </summary>
    ''' <param name="documentPath">Name of the document to open.</param>
    ''' <returns>Document object representing the opened document.</returns>
    Public Overrides Function OpenDocument(documentPath As String) As Global.SolbeLia.Interfaces.Cad.IDocument
      ' Returns the wrapper for a document that is already open, or opens it silently. Either way
      ' the document is activated before it is returned.
      If Me.SolidWorks Is Nothing Then
        Throw New InvalidOperationException("SolidWorks == NULL")
      End If
      ' Checking the disk first lets the FileNotFoundException from GetDocument below mean only
      ' "not open yet", not "missing file".
      If File.Exists(documentPath) = False Then
        Throw New FileNotFoundException("Failed to open document: file not found.", documentPath)
      End If
      Dim document As Global.SolbeLia.Interfaces.Cad.IDocument = Nothing
      Try
        ' An open document is reused. GetDocument signals "not open" by throwing, and the catch
        ' turns that into an open attempt.
        document = Me.GetDocument(documentPath)
      Catch ex As FileNotFoundException
        Dim specification As DocumentSpecification
        specification = Me.SolidWorks.GetOpenDocSpec(documentPath)
        ' Silent opening suppresses the application's interactive prompts during the load.
        specification.Silent = True
        Dim existing As ModelDoc2
        existing = Me.SolidWorks.OpenDoc7(specification)
        If existing Is Nothing = False Then
          Dim doc As New Document(Me, existing)
          ' A newly opened document is announced to the base class exactly as GetDocument
          ' announces documents it finds.
          MyBase.NotifyDocumentCreated(doc)
          document = doc
        End If
      End Try
      ' Reached when OpenDoc7 returned Nothing. That case is reported as a failed open rather than
      ' as a missing file.
      If document Is Nothing Then
        Throw New OpeningDocumentFailedException("Failed to open document: " & documentPath)
      End If
      ' Activation happens on both paths, so the returned document is the active one in the
      ' application.
      document.Activate()
      Return document
    End Function

    ''' <summary>
    ''' Looks up a document by name.
    ''' </summary>
    ''' <param name="documentName">Name of the document to search for.</param>
    ''' <returns>Document object representing the open document.</returns>
    ''' <exception cref="FileNotFoundException">The document is not open.</exception>
    Public Overrides Function GetDocument(documentName As String) As Global.SolbeLia.Interfaces.Cad.IDocument
      ' Asks the application for an open document by name. Throws InvalidOperationException
      ' without an application and FileNotFoundException when nothing matches.
      If Me.SolidWorks Is Nothing Then
        Throw New InvalidOperationException("SolidWorks == NULL")
      End If
      Dim existing As ModelDoc2 = Me.SolidWorks.GetOpenDocument(documentName)
      If existing Is Nothing Then
        Throw New FileNotFoundException("The specified document is not open in SolidWorks session.", documentName)
      End If
      ' A new wrapper is created and announced on every call, even for a document already wrapped
      ' earlier, so repeated lookups give separate Document objects.
      Dim doc As New Document(Me, existing)
      MyBase.NotifyDocumentCreated(doc)
      Return doc
    End Function

    Public Overrides Function DocumentExists(documentName As String) As Boolean
      If Me.SolidWorks Is Nothing Then
        Throw New InvalidOperationException("SolidWorks == NULL")
      End If
      ' Same lookup as GetDocument, but it reports the result as a Boolean instead of throwing,
      ' and it creates and announces nothing.
      Return Me.SolidWorks.GetOpenDocument(documentName) Is Nothing = False
    End Function

    ''' <summary>
    ''' The base is disposed first, then the attribute definition and application references are
    ''' dropped.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
      MyBase.Dispose(disposing)
      Me._attributeDefinition = Nothing
      ' Note: Disconnect() raises COMException with S_FALSE (1) HRESULT.
      Try
        ' Clearing the WithEvents property detaches the handlers. If that throws COMException, the
        ' catch clears the backing field directly, so the reference is released either way.
        Me.SolidWorks = Nothing
      Catch ex As System.Runtime.InteropServices.COMException
        Me._solidWorks = Nothing
      End Try
    End Sub
#Region "ICadSession Members"

    ''' <summary>
    ''' Turns a command descriptor into the implementation class for this application, passing this
    ''' session to each one. Types not listed are handed to the base class.
    ''' </summary>
    Public Overrides Function CreateCommand(info As SolbeLia.Interfaces.Cad.Command) As SolbeLia.Interfaces.Cad.CommandImplementation
      Dim implementation As SolbeLia.Interfaces.Cad.CommandImplementation

      ' Select Case compares Type objects for equality, so only the exact runtime type matches. A
      ' subclass of a listed command type falls through to the base implementation.
      Select Case info.GetType()
        Case GetType(SolbeLia.Interfaces.Cad.ReadFileNameCommand)
          implementation = New ReadFileNameCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadFileNameCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReadDirectoryNameCommand)
          implementation = New ReadDirectoryNameCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadDirectoryNameCommand), Me)
          ' --- SolidWorks implementation -
        Case GetType(SolbeLia.Interfaces.Cad.OpenDocumentCommand)
          implementation = New OpenDocumentCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.OpenDocumentCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.CloseDocumentCommand)
          implementation = New CloseDocumentCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.CloseDocumentCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SaveDocumentCommand)
          implementation = New SaveDocumentAsCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SaveDocumentAsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SaveDocumentAsCommand)
          implementation = New SaveDocumentAsCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SaveDocumentAsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.DimensionCommand)
          implementation = New DimensionCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.DimensionCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.RebuildCommand)
          implementation = New RebuildCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.RebuildCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ConfigurationCommand)
          implementation = New ConfigurationCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ConfigurationCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetCustomPropertyCommand)
          implementation = New SetCustomPropertyCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetCustomPropertyCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SuppressComponentCommand)
          implementation = New SuppressComponentCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SuppressComponentCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SuppressFeatureCommand)
          implementation = New SuppressFeatureCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SuppressFeatureCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReadCustomPropertyCommand)
          implementation = New ReadCustomPropertyCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadCustomPropertyCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReadCustomPropertiesCommand)
          implementation = New ReadCustomPropertiesCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadCustomPropertiesCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetCustomPropertiesCommand)
          implementation = New SetCustomPropertiesCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetCustomPropertiesCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReadDimensionCommand)
          implementation = New ReadDimensionCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadDimensionCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.RunSolidWorksMacroCommand)
          implementation = New RunSolidWorksMacroCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.RunSolidWorksMacroCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ShowNamedViewCommand)
          implementation = New ShowNamedViewCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ShowNamedViewCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SendKeysCommand)
          implementation = New SendKeysCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SendKeysCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetDensityCommand)
          implementation = New SetDensityCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetDensityCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetViewScaleCommand)
          implementation = New SetViewScaleCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetViewScaleCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetMaterialCommand)
          implementation = New SetMaterialCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetMaterialCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.InsertComponentCommand)
          implementation = New InsertComponentCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.InsertComponentCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetComponentReferenceCommand)
          implementation = New SetComponentReferenceCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetComponentReferenceCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.MateComponentsCommand)
          implementation = New MateComponentsCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.MateComponentsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReplaceComponentCommand)
          implementation = New ReplaceComponentCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReplaceComponentCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReplaceAllComponentsCommand)
          implementation = New ReplaceAllComponentsCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReplaceAllComponentsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.PackAndGoCommand)
          implementation = New PackAndGoCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.PackAndGoCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.PurgeCommand)
          implementation = New PurgeCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.PurgeCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetVisibilityCommand)
          implementation = New SetVisibilityCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetVisibilityCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetLayerVisibilityCommand)
          implementation = New SetLayerVisibilityCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetLayerVisibilityCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetColorCommand)
          implementation = New SetColorCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetColorCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetAppearanceCommand)
          implementation = New SetAppearanceCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetAppearanceCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ResolveLightweightComponentsCommand)
          implementation = New ResolveAllLightweightCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ResolveLightweightComponentsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.HideDanglingAnnotationsCommand)
          implementation = New HideDanglingAnnotationsCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.HideDanglingAnnotationsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ArrangeDimensionsCommand)
          implementation = New ArrangeDimensionsCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ArrangeDimensionsCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ChangeSheetFormatCommand)
          implementation = New ChangeSheetFormatCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ChangeSheetFormatCommand), Me)
          ' --- SolidWorksSpecificCommands ---
        Case GetType(SolbeLia.Interfaces.Cad.LoadSolidWorksAddInCommand)
          implementation = New LoadAddinCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.LoadSolidWorksAddInCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.UnloadSolidWorksAddInCommand)
          implementation = New UnloadAddinCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.UnloadSolidWorksAddInCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.DeleteComponentCommand)
          implementation = New DeleteComponentCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.DeleteComponentCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.DeleteFeatureCommand)
          implementation = New DeleteFeatureCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.DeleteFeatureCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.DeleteConfigurationCommand)
          implementation = New DeleteConfigurationCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.DeleteConfigurationCommand), Me)
        ' Three descriptor types share one implementation. DirectCast succeeds only when the
        ' instance is a SetGraphicsUpdateCommand or derives from it.
        Case GetType(SolbeLia.Interfaces.Cad.SetGraphicsUpdateCommand), GetType(SolbeLia.Interfaces.Cad.EnableGraphicsUpdateCommand), GetType(SolbeLia.Interfaces.Cad.DisableGraphicsUpdateCommand)
          implementation = New SetGraphicsUpdateCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetGraphicsUpdateCommand), Me)

        Case GetType(SolbeLia.Interfaces.Cad.SetPerspectiveCommand)
          implementation = New SetPerspectiveCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetPerspectiveCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ZoomToFitCommand)
          implementation = New ZoomToFitCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ZoomToFitCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.RenderCommand)
          implementation = New RenderCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.RenderCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ApplyDisplayStateCommand)
          implementation = New ApplyDisplayStateCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ApplyDisplayStateCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.SetViewPositionCommand)
          implementation = New SetViewPositionCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.SetViewPositionCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.InsertBomCommand)
          implementation = New InsertBomCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.InsertBomCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.RenameFeatureCommand)
          implementation = New RenameFeatureCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.RenameFeatureCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ActivateSheetCommand)
          implementation = New ActivateSheetCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ActivateSheetCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.WorkOnCommand)
          implementation = New WorkOnCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.WorkOnCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.PushContextCommand)
          implementation = New PushContextCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.PushContextCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.PopContextCommand)
          implementation = New PopContextCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.PopContextCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReadReferencesCommand)
          implementation = New ReadReferencesCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadReferencesCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReadBomCommand)
          implementation = New ReadBomCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReadBomCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.ReplaceReferenceCommand)
          implementation = New ReplaceReferenceCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.ReplaceReferenceCommand), Me)
        Case GetType(SolbeLia.Interfaces.Cad.GetSuppressionCommand)
          implementation = New GetSuppressionCommandImplementation(DirectCast(info, SolbeLia.Interfaces.Cad.GetSuppressionCommand), Me)
        Case Else
          ' The base class decides what happens with command types this application does not
          ' handle.
          Return MyBase.CreateCommand(info)
      End Select
      Return implementation
    End Function
#End Region ' ICadSession Members
#Region "Callbacks"

    ''' <summary>
    ''' Handled only to satisfy the event signature. It returns 0 and raises nothing.
    ''' </summary>
    Private Function _solidWorks_FileNewNotify2(newDoc As Object, docType As Integer, _
       templateName As String) As Integer Handles SolidWorks.FileNewNotify2
      Return 0
    End Function

    ''' <summary>
    ''' Publishes a DocumentLoadedFeed for the given file through the base class.
    ''' </summary>
    Private Sub HandleDocumendLoaded(fileName As String)
      MyBase.NotifyOnNext(New DocumentLoadedFeed(fileName, Me))
    End Sub

    Private Function _solidWorks_DocumentLoadNotify(docTitle As String, fileName As String) As Integer Handles SolidWorks.DocumentLoadNotify2
      ' Loads that come without a file name are ignored, so no feed is raised for them.
      If String.IsNullOrEmpty(fileName) Then Return 0
      HandleDocumendLoaded(fileName)
      Return 0
    End Function

    Private Sub HandleDocumentPreLoaded(fileName As String)
    End Sub

    ''' <summary>
    ''' Holds the active document path recorded at the last active-document change. The idle handler
    ''' uses it to notice when no document is active any more.
    ''' </summary>
    Private _previousActiveDocumentPath As String = String.Empty

    Private Function _solidWorks_IdleNotify() As Integer Handles SolidWorks.OnIdleNotify
      ' Fires once per change from "some document active" to "none active". Clearing the stored
      ' path stops later idle calls from repeating the NoActiveDocumentFeed.
      If String.IsNullOrWhiteSpace(_previousActiveDocumentPath) = False AndAlso String.IsNullOrWhiteSpace(Me.ActiveDocumentPath) Then
        _previousActiveDocumentPath = String.Empty
        MyBase.NotifyOnNext(New NoActiveDocumentFeed(Me.ContextName, Me.ContextType))
      End If
      Return 0
    End Function

    Private Function _solidWorks_DocumentLoadPreNotify(fileName As String) As Integer Handles SolidWorks.FileOpenPreNotify
      ' Raised before a file is opened, and before any matching DocumentOpenedFeed from
      ' FileOpenPostNotify.
      MyBase.NotifyOnNext(New DocumentLoadingFeed(fileName, Me))
      Return 0
    End Function

    Private Function _solidWorks_ActiveModelDocChangeNotify() As Integer Handles SolidWorks.ActiveModelDocChangeNotify
      ' A change event with empty names is raised first. The feed below then carries the details.
      MyBase.OnActiveDocumentChanged(New SolbeLia.Interfaces.Cad.ActiveDocChangedEventArgs(String.Empty, String.Empty))
      Dim pathName As String = Nothing
      Dim type As SolbeLia.Interfaces.Cad.DocumentType = Nothing
      ' Recording the path here arms the idle handler's check for the moment the application ends
      ' up with no active document.
      _previousActiveDocumentPath = Me.ActiveDocumentPath
      If _solidWorks.ActiveDoc Is Nothing = False Then
        Dim document As ModelDoc2 = _solidWorks.ActiveDoc
        ' Unlike ActiveDocumentPath, this uses the active document's own path without the
        ' edit-target or title fallback, so an unsaved document gives an empty path. With no
        ' active document, pathName stays Nothing and type keeps its default.
        pathName = document.GetPathName
        Select Case document.GetType
          Case swDocumentTypes_e.swDocPART
            type = SolbeLia.Interfaces.Cad.DocumentType.Part
          Case swDocumentTypes_e.swDocASSEMBLY
            type = SolbeLia.Interfaces.Cad.DocumentType.Assembly
          Case swDocumentTypes_e.swDocDRAWING
            type = SolbeLia.Interfaces.Cad.DocumentType.Drawing
        End Select
      End If
      MyBase.SubmitFeed(New SolbeLia.Cad.ActiveDocumentChangedFeed(pathName, type, Me))
      Return 0
    End Function

    Private Function _solidWorks_FileOpenPostNotify(fileName As String) As Integer Handles SolidWorks.FileOpenPostNotify
      ' Relays the opened file's name as a DocumentOpenedFeed after the application reports the
      ' open complete.
      MyBase.NotifyOnNext(New SolbeLia.Cad.DocumentOpenedFeed(fileName, Me))
      Return 0
    End Function

    Private Function _solidWorks_FileCloseNotify(fileName As String, reason As Integer) As Integer Handles SolidWorks.FileCloseNotify
      ' The application's close reason code is passed through unchanged inside the
      ' DocumentClosedFeed.
      MyBase.NotifyOnNext(New SolbeLia.Cad.DocumentClosedFeed(fileName, reason, Me))
      Return 0
    End Function

#End Region
  End Class

End Namespace
