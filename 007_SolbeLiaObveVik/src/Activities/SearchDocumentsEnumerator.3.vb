' Lazily lists document files under the folder of the mode's current document. For each selected
' document type it asks the document context service for that type's extension and appends it to
' the caller's pattern. Results come out type by type: parts, then assemblies, then drawings.
' Names containing "~$" are dropped. Because the iterator is deferred, nothing touches the disk
' until the caller starts enumerating, and each new enumeration repeats the searches.
Imports System.IO
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' Used to enumerate document files in a directory and sub-directories
    ''' </summary>
    Public Class SearchDocumentsEnumerator

        ''' <summary>
        ''' The directory is read from the document's path once and stored as a string, so it stays
        ''' fixed for this enumerator.
        ''' </summary>
        Public Sub New(documentManagerMode As ObveVikBase,
                       searchPattern As String,
                       Optional includeParts As Boolean = True,
                       Optional includeAssemblies As Boolean = True,
                       Optional includeDrawings As Boolean = True,
                       Optional includeSubdirectories As Boolean = True)

            _directoryName = documentManagerMode.Document.Path
            _documentManagerMode = documentManagerMode
            _searchPattern = searchPattern
            _includeParts = includeParts
            _includeAssemblies = includeAssemblies
            _includeDrawings = includeDrawings
            _includeSubdirectories = includeSubdirectories

        End Sub

        ''' <summary>
        ''' Enumerator over each file in the directory specified
        ''' </summary>
        ''' <returns></returns>
        Public Function EnumerateFiles() As IEnumerable(Of String)
            ' Only hands back the deferred sequence, so directory errors appear while enumerating,
            ' not on this call.
            Return EnumerateFilesFromDirectory()
        End Function

        ''' <summary>
        ''' Returns file names in the directory
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Iterator Function EnumerateFilesFromDirectory() As IEnumerable(Of String)

            Dim searchPattern As String
            Dim searchOption As IO.SearchOption
            Dim enumeratedFileNames As IEnumerable(Of String)

            ' AllDirectories makes each type's search go into every subfolder below the document's
            ' folder.
            If _includeSubdirectories Then
                searchOption = IO.SearchOption.AllDirectories
            Else
                searchOption = IO.SearchOption.TopDirectoryOnly
            End If

            Dim files As String() = New String() {}

            If _includeParts Then
                ' The extension is appended directly to the caller's pattern. For example,
                ' "Frame*" plus the part extension matches part files whose names start with
                ' Frame.
                searchPattern = String.Concat(_searchPattern, _documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Part))
                enumeratedFileNames = IO.Directory.EnumerateFiles(_directoryName, searchPattern, searchOption)
                ' The check runs on the full path, so a "~$" in a folder name also skips the file.
                For Each fileName In enumeratedFileNames
                    'Ignore loaded (temporary) files
                    If fileName.Contains("~$") Then Continue For
                    Yield fileName
                Next
            End If

            ' Assembly results start only after every part result has been consumed.
            If _includeAssemblies Then
                searchPattern = String.Concat(_searchPattern, _documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Assembly))
                enumeratedFileNames = IO.Directory.EnumerateFiles(_directoryName, searchPattern, searchOption)

                For Each fileName In enumeratedFileNames
                    If fileName.Contains("~$") Then Continue For
                    Yield fileName
                Next
            End If

            ' Drawings are searched last, after parts and assemblies.
            If _includeDrawings Then
                searchPattern = String.Concat(_searchPattern, _documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Drawing))
                enumeratedFileNames = IO.Directory.EnumerateFiles(_directoryName, searchPattern, searchOption)

                For Each fileName In enumeratedFileNames
                    If fileName.Contains("~$") Then Continue For
                    Yield fileName
                Next

            End If



        End Function

        ''' <summary>
        ''' All settings are set by the constructor and are read-only, so the results depend only on
        ''' the disk at the time of enumeration.
        ''' </summary>
        Private ReadOnly _directoryName As String
        Private ReadOnly _documentManagerMode As ObveVikBase
        Private ReadOnly _searchPattern As String
        Private ReadOnly _includeParts As Boolean
        Private ReadOnly _includeAssemblies As Boolean
        Private ReadOnly _includeDrawings As Boolean
        Private ReadOnly _includeSubdirectories As Boolean

    End Class

End Namespace
