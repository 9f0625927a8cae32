' Stands in for SolidWorks.Interop.sldworks.SldWorks (the SolidWorks application object, ProgId
' "SldWorks.Application"); its DSldWorksEvents come from SolidWorks.Interop.sldworks.Events. It keeps the documents it opened from disk,
' the application preferences, the loaded add-ins and the working directory.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace SolidWorks.Interop.sldworks


    <ComVisible(True), ProgId("SldWorks.Application")>
    Public Class SldWorks
        Inherits StandIn.SldWorksEventSource

        Private ReadOnly _documents As New List(Of ModelDocument)
        Private _activeDocument As ModelDocument
        Private ReadOnly _preferences As New PreferenceStore()
        Private ReadOnly _addIns As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _commandManagers As New Dictionary(Of Integer, CommandManagerItem)
        Private _workingDirectory As String = String.Empty


        ''' <summary>The revision this stand-in reports; a runner may set another one.</summary>
        Public Shared Property StandInRevision As String = "32.1.0"

#Region "Documents"
        Public ReadOnly Property ActiveDoc As Object
            Get
                Return _activeDocument
            End Get
        End Property

        Public Function OpenDoc6(FileName As String, Type As Integer, Options As Integer, Configuration As String, ByRef Errors As Integer, ByRef Warnings As Integer) As ModelDoc2
            Dim spec As New DocumentSpecificationItem With {.FileName = FileName, .DocumentType = Type, .ConfigurationName = Configuration, .ReadOnly = (Options And 2) <> 0}
            Dim doc = OpenDoc7(spec)
            Errors = spec.Error
            Warnings = spec.Warning
            Return doc
        End Function

        Public Function OpenDoc7(Specification As DocumentSpecification) As ModelDoc2
            Dim doc = Load(Specification.FileName, Specification.DocumentType, Specification.ReadOnly, Specification)
            If doc Is Nothing Then Return Nothing
            If Not String.IsNullOrEmpty(Specification.ConfigurationName) Then doc.ShowConfiguration2(Specification.ConfigurationName)
            Activate(doc)
            Return doc
        End Function

        Public Function GetOpenDocSpec(FileName As String) As Object
            Return New DocumentSpecificationItem With {.FileName = FileName, .DocumentType = ModelDocument.TypeFromPath(FileName)}
        End Function

        Public Function ActivateDoc(Name As String) As Object
            Dim errors As Integer
            Return ActivateDoc2(Name, True, errors)
        End Function

        Public Function ActivateDoc2(Name As String, Silent As Boolean, ByRef Errors As Integer) As Object
            Dim doc = Find(Name)
            If doc Is Nothing Then
                Errors = 1
                Return Nothing
            End If
            Errors = 0
            Activate(doc)
            Return doc
        End Function

        Public Function GetOpenDocument(DocName As String) As ModelDoc2
            Return Find(DocName)
        End Function

        Public Function GetFirstDocument() As Object
            Return _documents.FirstOrDefault()
        End Function

        Public Function GetDocuments() As Object
            If _documents.Count = 0 Then Return Nothing
            Return _documents.Cast(Of Object).ToArray()
        End Function

        Public Function GetDocumentCount() As Integer
            Return _documents.Count
        End Function

        Public Function EnumDocuments2() As EnumDocuments2
            Return New DocumentEnumerator(_documents.Cast(Of ModelDoc2).ToList())
        End Function

        Public Sub CloseDoc(Name As String)
            Dim doc = Find(Name)
            If doc Is Nothing Then Return
            _documents.Remove(doc)
            doc.OnClosed()
            RaiseFileCloseNotify(doc.GetPathName(), 0)
            If _activeDocument Is doc Then Activate(_documents.LastOrDefault(Function(d) d.Visible))
        End Sub

        Public Sub QuitDoc(Name As String)
            CloseDoc(Name)
        End Sub

        Public Function CloseAllDocuments(IncludeUnsaved As Boolean) As Boolean
            For Each doc In _documents.ToList()
                If IncludeUnsaved OrElse Not doc.GetSaveFlag() Then CloseDoc(doc.GetPathName())
            Next
            Return _documents.Count = 0
        End Function

        Public Function CopyDocument(SourceDoc As String, DestDoc As String, FromChildren As Object, ToChildren As Object, [Option] As Integer) As Integer
            If Not File.Exists(SourceDoc) Then Return 1
            Dim overwrite As Boolean = ([Option] And 1) <> 0
            If File.Exists(DestDoc) AndAlso Not overwrite Then Return 2
            File.Copy(SourceDoc, DestDoc, overwrite)
            Return 0
        End Function

        Public Function ReplaceReferencedDocument(ReferencingDocument As String, ReferencedDocument As String, NewReference As String) As Boolean
            If Not File.Exists(ReferencingDocument) Then Return False
            Dim doc = Find(ReferencingDocument)
            Dim wasOpen = doc IsNot Nothing
            If Not wasOpen Then doc = Load(ReferencingDocument, 0, False, Nothing)
            Dim replaced = doc.ReplaceReference(ReferencedDocument, NewReference)
            If replaced Then doc.WriteFile(doc.GetPathName())
            If Not wasOpen Then _documents.Remove(doc)
            Return replaced
        End Function

        Public Function GetPreviewBitmapFile(DocumentPath As String, ConfigName As String, BitMapFile As String) As Boolean
            Return False
        End Function

        Public Function GetMassProperties2(FilePathName As String, ConfigurationName As String, Accuracy As Integer) As Object
            Dim doc = Find(FilePathName)
            If doc Is Nothing Then Return Nothing
            Return doc.MassPropertyValues(ConfigurationName)
        End Function

        Friend Function Find(name As String) As ModelDocument
            If String.IsNullOrEmpty(name) Then Return Nothing
            Return _documents.FirstOrDefault(Function(d) String.Equals(d.GetPathName(), name, StringComparison.OrdinalIgnoreCase) OrElse
                                                         String.Equals(d.GetTitle(), name, StringComparison.OrdinalIgnoreCase) OrElse
                                                         String.Equals(Path.GetFileNameWithoutExtension(d.GetPathName()), name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>Opens a document from disk, or returns it when it is open already. A referenced document loads hidden.</summary>
        Friend Function Load(fileName As String, type As Integer, [readOnly] As Boolean, spec As DocumentSpecification, Optional visible As Boolean = True) As ModelDocument
            If spec IsNot Nothing Then
                spec.Error = 0
                spec.Warning = 0
            End If
            Dim existing = Find(fileName)
            If existing IsNot Nothing Then
                If visible Then existing.Visible = True
                If spec IsNot Nothing Then spec.Warning = 128
                Return existing
            End If
            If String.IsNullOrEmpty(fileName) OrElse Not File.Exists(fileName) Then
                If spec IsNot Nothing Then spec.Error = 2
                Return Nothing
            End If
            fileName = Path.GetFullPath(fileName)
            If type = 0 Then type = ModelDocument.TypeFromPath(fileName)
            Dim doc = ModelDocument.Create(Me, type)
            If doc Is Nothing Then
                If spec IsNot Nothing Then spec.Error = 1
                Return Nothing
            End If
            RaiseFileOpenPreNotify(fileName)
            doc.ReadFile(fileName)
            doc.OpenedReadOnly = [readOnly] OrElse (File.GetAttributes(fileName) And FileAttributes.ReadOnly) <> 0
            If doc.OpenedReadOnly AndAlso spec IsNot Nothing Then spec.Warning = spec.Warning Or 2
            doc.Visible = visible
            _documents.Add(doc)
            ' The components of an assembly are loaded with it, hidden, as SOLIDWORKS loads them resolved.
            If TypeOf doc Is AssemblyDocument Then DirectCast(doc, AssemblyDocument).Components.ForEach(Sub(c) Load(c.PathName, 0, False, Nothing, False))
            RaiseDocumentLoadNotify2(doc.GetTitle(), fileName)
            RaiseFileOpenNotify2(fileName)
            RaiseFileOpenPostNotify(fileName)
            Return doc
        End Function

        Private Sub Activate(doc As ModelDocument)
            If doc IsNot Nothing Then doc.Visible = True
            If _activeDocument Is doc Then Return
            _activeDocument = doc
            RaiseActiveDocChangeNotify()
            RaiseActiveModelDocChangeNotify()
        End Sub
#End Region

#Region "Application"
        Public Function RevisionNumber() As String
            Return StandInRevision
        End Function

        Public Function GetProcessID() As Integer
            Return Process.GetCurrentProcess().Id
        End Function

        Public Function Frame() As Object
            Return New FrameItem()
        End Function

        Public Property Visible As Boolean

        ''' <summary>Ends the session: closes the documents and tells the listeners that the application goes away.</summary>
        Public Sub ExitApp()
            For Each doc In _documents.ToList()
                CloseDoc(doc.GetPathName())
            Next
            RaiseDestroyNotify()
        End Sub

        ''' <summary>Tells the listeners that a command of the host opens, as RunCommand does before it runs one.</summary>
        Friend Sub OpenCommand(command As Integer)
            RaiseCommandOpenPreNotify(command, 0)
        End Sub

        ''' <summary>Lets a runner play the host's idle loop.</summary>
        Public Sub RaiseIdle()
            RaiseOnIdleNotify()
        End Sub

        Public Function GetCurrentWorkingDirectory() As String
            Return _workingDirectory
        End Function

        Public Function SetCurrentWorkingDirectory(CurrentWorkingDirectory As String) As Boolean
            _workingDirectory = CurrentWorkingDirectory
            Return True
        End Function

        Public Function Command(CommandID As Integer, Args As Object) As Object
            Return False
        End Function

        Public Function RunMacro(FilePathName As String, ModuleName As String, ProcedureName As String) As Boolean
            Dim errorCode As Integer
            Return RunMacro2(FilePathName, ModuleName, ProcedureName, 0, errorCode)
        End Function

        ''' <summary>There is no VBA engine here: a missing file reports swRunMacroError_InvalidArg (1), any other file swRunMacroError_MacrosAreDisabled (2).</summary>
        Public Function RunMacro2(FilePathName As String, ModuleName As String, ProcedureName As String, Options As Integer, ByRef [Error] As Integer) As Boolean
            [Error] = If(File.Exists(FilePathName), 2, 1)
            Return False
        End Function

        Public Function GetMaterialDatabases() As Object
            Return New String() {}
        End Function
#End Region

#Region "Preferences"
        Public Function GetUserPreferenceIntegerValue(UserPreferenceValue As Integer) As Integer
            Return _preferences.GetInteger(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceIntegerValue(UserPreferenceValue As Integer, Value As Integer) As Boolean
            _preferences.SetInteger(UserPreferenceValue, Value)
            Return True
        End Function

        Public Function GetUserPreferenceToggle(UserPreferenceValue As Integer) As Boolean
            Return _preferences.GetToggle(UserPreferenceValue)
        End Function

        Public Sub SetUserPreferenceToggle(UserPreferenceValue As Integer, OnFlag As Boolean)
            _preferences.SetToggle(UserPreferenceValue, OnFlag)
        End Sub

        Public Function GetUserPreferenceDoubleValue(UserPreferenceValue As Integer) As Double
            Return _preferences.GetDouble(UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceDoubleValue(UserPreferenceValue As Integer, Value As Double) As Boolean
            _preferences.SetDouble(UserPreferenceValue, Value)
            Return True
        End Function

        Public Function GetUserPreferenceStringValue(UserPreferenceValue As Integer) As String
            Return _preferences.GetString(PreferenceStore.StringKind, UserPreferenceValue)
        End Function

        Public Function SetUserPreferenceStringValue(UserPreferenceValue As Integer, Value As String) As Boolean
            _preferences.SetString(PreferenceStore.StringKind, UserPreferenceValue, Value)
            Return True
        End Function

        Public Function GetUserPreferenceStringListValue(UserPreference As Integer) As String
            Return _preferences.GetString(PreferenceStore.StringListKind, UserPreference)
        End Function

        Public Sub SetUserPreferenceStringListValue(UserPreference As Integer, Value As String)
            _preferences.SetString(PreferenceStore.StringListKind, UserPreference, Value)
        End Sub
#End Region

#Region "Add-ins and user interface"
        Private ReadOnly _addInCallbacks As New Dictionary(Of Integer, Object)

        ''' <summary>Keeps the object on which the command callbacks of the add-in with this cookie are called by name.</summary>
        Public Function SetAddinCallbackInfo2(ModuleHandle As Long, AddinCallbacks As Object, Cookie As Integer) As Boolean
            _addInCallbacks(Cookie) = AddinCallbacks
            Return True
        End Function

        ''' <summary>Loads an add-in assembly by path: 0 when loaded, 2 when it is loaded already, -1 when it cannot be found.</summary>
        Public Function LoadAddIn(FileName As String) As Integer
            If _addIns.ContainsKey(FileName) Then Return 2
            If Not File.Exists(FileName) Then Return -1
            _addIns(FileName) = Nothing
            Return 0
        End Function

        Public Function UnloadAddIn(FileName As String) As Integer
            If Not _addIns.Remove(FileName) Then Return 1
            Return 0
        End Function

        ''' <summary>Registers a running add-in object under its class id, as the host does when it connects one.</summary>
        Public Sub RegisterAddInObject(clsid As String, addIn As Object)
            _addIns(clsid.Trim("{"c, "}"c)) = addIn
        End Sub

        Public Function GetAddInObject(clsid As String) As Object
            Dim addIn As Object = Nothing
            _addIns.TryGetValue(clsid.Trim("{"c, "}"c), addIn)
            Return addIn
        End Function

        Public Function GetCommandManager(Cookie As Integer) As CommandManager
            Dim manager As CommandManagerItem = Nothing
            If Not _commandManagers.TryGetValue(Cookie, manager) Then
                manager = New CommandManagerItem()
                _commandManagers(Cookie) = manager
            End If
            Return manager
        End Function

        Private ReadOnly _menuItems As New List(Of String)

        Public Function AddMenuItem3(DocumentType As Integer, Cookie As Integer, MenuItem As String, Position As Integer, CallbackFcnAndModule As String, EnableMethod As String, HintString As String, BitmapFileName As String) As Boolean
            _menuItems.Add(DocumentType & "|" & MenuItem & "|" & CallbackFcnAndModule)
            Return True
        End Function

        Public Function RemoveMenu(DocumentType As Integer, MenuItemString As String, CallbackFcnAndModule As String) As Boolean
            Return _menuItems.Remove(DocumentType & "|" & MenuItemString & "|" & CallbackFcnAndModule)
        End Function

        Public Function CreateTaskpaneView3(ImageList As Object, ToolTip As String) As TaskpaneView
            Return New TaskpaneViewItem()
        End Function

        Private ReadOnly _attributeDefinitions As New Dictionary(Of String, AttributeDefItem)(StringComparer.OrdinalIgnoreCase)

        Public Function DefineAttribute(Name As String) As Object
            Dim definition As AttributeDefItem = Nothing
            If Not _attributeDefinitions.TryGetValue(Name, definition) Then
                definition = New AttributeDefItem(Name)
                _attributeDefinitions(Name) = definition
            End If
            Return definition
        End Function

        Public Function GetExportFileData(FileType As Integer) As Object
            If FileType = 1 Then Return New ExportPdfDataItem()
            Return Nothing
        End Function

        Public Function GetRayTraceRenderer(RendererType As Integer) As Object
            Return New RayTraceRendererItem()
        End Function
#End Region

    End Class

End Namespace
