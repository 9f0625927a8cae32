Imports System.Windows
Imports System.IO
Imports SolbeLia.Interfaces

''' <summary>
''' Gets all instances of SolidWorks documents opened and are obtained only once even if a file is open more than once.
''' </summary>
Public Class SearchSolidWorksOpenDocuments
    Inherits SearchRule

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks)
        MyBase.New(solidWorks)
    End Sub

    Public Property OriginalDocumentName As String

    ''' <summary>Gets all instances of SolidWorks documents opened and are obtained only once even if a file is open more than once.</summary>
    ''' <param name="document">The document to be analyzed for references.</param>
    Public Overrides Function GetDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()
        ' GetDocuments returns Nothing when no documents are open, which yields an empty
        ' array.
        Dim result As Object = Me.SolidWorks.GetDocuments

        Dim files As New List(Of IO.FileInfo)
        If Not result Is Nothing Then
            Dim documents As Array = TryCast(result, Array)

            Dim enumeration As System.Collections.IEnumerator = documents.GetEnumerator
            Dim value As Object
            While enumeration.MoveNext
                value = enumeration.Current
                Dim modelDoc As Global.SolidWorks.Interop.sldworks.ModelDoc2
                ' Every element must be a ModelDoc2, because CType throws on any other type.
                modelDoc = CType(value, Global.SolidWorks.Interop.sldworks.ModelDoc2)
                Dim file As IO.FileInfo = If(String.IsNullOrEmpty(modelDoc.GetPathName), Nothing, New IO.FileInfo(modelDoc.GetPathName))
                ' Documents whose path does not exist on disk are left out. The document
                ' argument plays no part in the result.
                If file IsNot Nothing AndAlso file.Exists Then files.Add(file)
            End While
        End If

        Return files.ToArray
    End Function

End Class

''' <summary>
''' Rule based on the document folders listed in the application's file location options.
''' </summary>
Public Class SearchReferencedDocumentsOptionFolders
    Inherits SearchRule

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks)
        MyBase.New(solidWorks)
    End Sub

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks, ByVal searchFilters As List(Of String))
        Me.New(solidWorks)
        Me.SearchPatterns = searchFilters
    End Sub

    Public Overrides Function GetDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()
        'Get all the default search folders from SolidWorks.
        Dim folders As String = Me.SolidWorks.GetUserPreferenceStringValue(Global.SolidWorks.Interop.swconst.swUserPreferenceStringValue_e.swFileLocationsDocuments)

        'The result for swFileLocationsDocuments contains a semicolon delimited string containing the folder path.
        Dim foldersArray() As String = folders.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
        Dim dirInfo As IO.DirectoryInfo
        Dim subFolders As List(Of String)
        For Each item As String In foldersArray
            ' GetFullPath resolves a relative entry against the process's current directory.
            dirInfo = New IO.DirectoryInfo(Path.GetFullPath(item))
            ' An entry that does not resolve to an existing folder is skipped.
            If dirInfo.Exists Then
                ' Candidate paths join each option folder and its parents with trailing parts
                ' of the analysed document's path, as RecursionPathProvider.GetPaths builds
                ' them.
                subFolders = RecursionPathProvider.GetPaths(dirInfo.FullName, document.FullPath)
            End If
        Next
        Dim files() As IO.FileInfo = Nothing
        If files Is Nothing Then
            Return New IO.FileInfo() {}
        Else
            Return files
        End If

    End Function

End Class

''' <summary>
''' Finds drawings in the analysed model's own folder: either the drawing named after the model
''' or every drawing, optionally including subfolders.
''' </summary>
Public Class SearchDrawingsInReferencedDocumentFolder
    Inherits SearchRule

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks, ByVal searchSubfolders As Boolean, ByVal mode As SearchMode)
        MyBase.New(solidWorks)
        _searchMode = mode
        _searchSubfolders = searchSubfolders
    End Sub

    ''' <summary>
    ''' Depth-first. The current folder is checked before any subfolder, and the first hit in
    ''' GetDirectories order is returned. Returns Nothing when the folder is missing or no match
    ''' exists.
    ''' </summary>
    Private Function FindFileByName(ByVal rootFolder As String, ByVal fileName As String, ByVal searchSubFolders As Boolean) As System.IO.FileInfo
        If IO.Directory.Exists(rootFolder) Then
            Dim di As New System.IO.DirectoryInfo(rootFolder)
            Dim files() As System.IO.FileInfo
            files = di.GetFiles(fileName)
            ' A name without wildcards matches at most one file per folder.
            If files.Count = 1 Then
                Return files(0)
            ElseIf searchSubFolders Then
                'Search the subfolders for the first occurence of the file by name.
                Dim subfolder As System.IO.DirectoryInfo
                For Each subfolder In di.GetDirectories
                    Dim found As System.IO.FileInfo = FindFileByName(subfolder.FullName, fileName, searchSubFolders)
                    If found IsNot Nothing Then Return found
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends every match in rootFolder to foundFiles and, when asked, every match in all
    ''' nested folders. A missing folder adds nothing.
    ''' </summary>
    Private Sub FindFilesByPattern(ByVal rootFolder As String, ByVal pattern As String, ByVal searchSubFolders As Boolean, ByRef foundFiles As List(Of System.IO.FileInfo))
        If IO.Directory.Exists(rootFolder) Then
            Dim di As New System.IO.DirectoryInfo(rootFolder)
            Dim files() As System.IO.FileInfo
            files = di.GetFiles(pattern)
            foundFiles.AddRange(files)
            If searchSubFolders Then
                'Search the subfolders for files matching the pattern.
                Dim subfolder As System.IO.DirectoryInfo
                For Each subfolder In di.GetDirectories
                    FindFilesByPattern(subfolder.FullName, pattern, searchSubFolders, foundFiles)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the FileInfo obect representing the drawing associated to the
    ''' document in the {document} parameter.
    ''' </summary>
    ''' <param name="document">The document being analyzed for referencing documents.</param>
    ''' <returns>No files, the specific drawing file associated to the
    ''' document or all drawings in the document's folder.</returns>
    Public Overrides Function GetDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()
        Dim referencedDrawings As New List(Of IO.FileInfo)

        'Given the model's full path, either append the model's name
        'with SolidWorks' drawing extension ".slddrw", or search for
        'all drawing files, depending on the search mode.

        Dim folder As String = IO.Path.GetDirectoryName(document.FullPath)
        'Cannot generate a valid path ?
        If folder = String.Empty Then Return referencedDrawings.ToArray

        ' GetDirectoryName gives Nothing for a root path, and Nothing equals String.Empty in a
        ' Visual Basic comparison, so that case has already returned an empty array.
        Dim modelFolder As New System.IO.DirectoryInfo(folder)
        Dim modelFilename As String = IO.Path.GetFileNameWithoutExtension(document.FullPath)
        ' Example: "C:\Parts\bracket.sldprt" looks for "bracket.slddrw".
        Dim drawingFileName As String = modelFilename & _drawingExtension

        ' Any other mode returns an empty array.
        If _searchMode = SearchMode.DrawingFileNameSameAsModelFileName Then
            Dim fileInfo As System.IO.FileInfo
            fileInfo = FindFileByName(folder, drawingFileName, Me._searchSubfolders)
            If Not fileInfo Is Nothing Then
                referencedDrawings.Add(fileInfo)
            End If
        ElseIf _searchMode = SearchMode.AllDrawingsFiles Then
            Dim drawingSearchPattern As String = "*" & _drawingExtension
            Dim foundFiles As New List(Of IO.FileInfo)
            FindFilesByPattern(folder, drawingSearchPattern, Me._searchSubfolders, foundFiles)
            referencedDrawings.AddRange(foundFiles)
        End If

        Return referencedDrawings.ToArray
    End Function

    Private _drawingExtension As String = ".slddrw"

    Private _searchMode As SearchMode = SearchMode.DrawingFileNameSameAsModelFileName
    Private _searchSubfolders As Boolean = False

End Class

''' <summary>
''' Lists files matching the patterns in the active document's folder, which need not be the
''' analysed document's folder.
''' </summary>
Public Class SearchActiveDocumentFolder
    Inherits SearchFolderStructureRule

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks, ByVal searchPatterns As List(Of String))
        ' The folder is only known per call, so an empty path is passed here and replaced in
        ' GetDocuments.
        MyBase.New(solidWorks, searchPatterns, String.Empty)
    End Sub

    Public Overrides Function GetDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()
        Dim contextModel As Global.SolidWorks.Interop.sldworks.ModelDoc2
        contextModel = TryCast(Me.SolidWorks.ActiveDoc, Global.SolidWorks.Interop.sldworks.ModelDoc2)

        If Not contextModel Is Nothing AndAlso Not String.IsNullOrEmpty(contextModel.GetPathName) Then
            Dim dirInfo As New System.IO.DirectoryInfo(IO.Path.GetDirectoryName(contextModel.GetPathName))
            If dirInfo.Exists Then
                ' FolderPath must be set before the base call. It must end with a separator,
                ' because the base class strips the last segment with GetDirectoryName.
                Me.FolderPath = dirInfo.FullName
                'Make sure the folder ends with a back slash or forward slash.
                If Not FolderPath.EndsWith(Path.DirectorySeparatorChar) Then
                    FolderPath = FolderPath & Path.DirectorySeparatorChar
                End If
                Return MyBase.GetDocuments(document)
            End If
        End If

        ' No active document, or a missing folder, gives an empty array.
        Return New System.IO.FileInfo() {}
    End Function

End Class

''' <summary>
''' Lists files matching the patterns in one folder and, when SearchSubFolders is set, in all
''' nested folders.
''' </summary>
Public Class SearchFolderStructureRule
    Inherits SearchRule

    <CLSCompliant(False)> _
    Public Sub New(ByVal solidWorks As Global.SolidWorks.Interop.sldworks.SldWorks, ByVal searchPatterns As List(Of String), ByVal folderPath As String)
        MyBase.New(solidWorks, searchPatterns)

        _folderPath = folderPath

        'Make sure the folder ends with a back slash or forward slash.
        If Not _folderPath.EndsWith(Path.DirectorySeparatorChar) Then
            ' The trailing separator makes GetDirectoryName in GetDocuments return this folder
            ' instead of its parent, so "C:\Jobs\" gives "C:\Jobs".
            _folderPath = _folderPath & Path.DirectorySeparatorChar
        End If
    End Sub

    Private _folderPath As String = String.Empty

    ''' <summary>
    ''' The setter does not add the separator. Callers must end the value with one, as the
    ''' constructor does.
    ''' </summary>
    Friend Property FolderPath As String
        Get
            Return _folderPath
        End Get
        Set(value As String)
            _folderPath = value
        End Set
    End Property

    Private _searchSubfolders As Boolean

    ''' <summary>Gets a flag indicating whether to search subfolders of the folder to be analyzed.</summary>
    Public Property SearchSubFolders() As Boolean
        Get
            Return _searchSubfolders
        End Get
        Set(ByVal value As Boolean)
            _searchSubfolders = value
        End Set
    End Property

    Public Overrides Function GetDocuments(ByVal document As IDocumentInfo) As System.IO.FileInfo()
        Dim files As New Dictionary(Of String, System.IO.FileInfo)
        Dim documents() As System.IO.FileInfo

        ' Relies on the trailing separator on _folderPath. Without it, this would be the
        ' parent folder.
        Dim folderNameOnly As String = IO.Path.GetDirectoryName(_folderPath)
        Dim dirInfo As New IO.DirectoryInfo(If(folderNameOnly, _folderPath))
        If dirInfo.Exists Then
            documents = GetFiles(dirInfo)
            For Each fileInfo As System.IO.FileInfo In documents
                If Not files.ContainsKey(fileInfo.FullName) Then
                    files.Add(fileInfo.FullName, fileInfo)
                End If
            Next
        End If
        If SearchSubFolders AndAlso dirInfo.Exists Then RecurseSubfolders(dirInfo, files)

        Return files.Values.ToArray
    End Function

    ''' <summary>
    ''' Searches subfolders by invoking the same method recursively until as many folders
    ''' as exist are exhausted.
    ''' </summary>
    ''' <param name="di">The folder to begin the search.</param>
    ''' <param name="results">A collection of 0(zero) to as many elements
    ''' implementing the <see>IO.FileInfo</see> interface containing all files found 
    ''' within the folder referenced by the {dirInfo} parameter.</param>
    Private Sub RecurseSubfolders(ByVal di As System.IO.DirectoryInfo, ByRef results As Dictionary(Of String, System.IO.FileInfo))
        Dim files() As System.IO.FileInfo
        ' Depth-first over every nested folder. A file already in results is not replaced.
        For Each di In di.GetDirectories
            files = GetFiles(di)
            For Each fileInfo As System.IO.FileInfo In files
                If Not results.ContainsKey(fileInfo.FullName) Then
                    results.Add(fileInfo.FullName, fileInfo)
                End If
            Next
            RecurseSubfolders(di, results)
        Next
    End Sub

End Class
