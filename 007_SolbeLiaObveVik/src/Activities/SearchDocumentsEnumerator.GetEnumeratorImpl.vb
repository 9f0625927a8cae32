' Lazily enumerates document file paths in _directoryName for three document types, parts,
' assemblies and drawings, each enabled by its own flag. For each enabled type, the type's file
' extension from the document context service is appended to _searchPattern. Matching paths are
' then yielded, recursively when _includeSubdirectories is set. Results arrive type by type with
' parts first, and temporary names marked by a tilde are skipped.
Imports System.IO
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities
Partial Public Class SearchDocumentsEnumerator
    Private Iterator Function GetEnumeratorImpl() As IEnumerator(Of String)
        Dim options As SearchOption
        If _includeSubdirectories Then
            options = SearchOption.AllDirectories
        Else
            options = SearchOption.TopDirectoryOnly
        End If

        Dim filePaths As IEnumerable(Of String) = {}

        If _includeParts Then
            Dim pattern = _searchPattern & _documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Part)
            filePaths = Directory.EnumerateFiles(_directoryName, pattern, options)
            For Each filePath In filePaths
                ' Part paths are dropped if they contain any tilde, while the assembly and drawing
                ' loops below drop only paths containing "~$".
                If filePath.Contains("~") Then Continue For
                Yield filePath
            Next
        End If

        If _includeAssemblies Then
            Dim pattern = _searchPattern & _documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Assembly)
            filePaths = Directory.EnumerateFiles(_directoryName, pattern, options)
            For Each filePath In filePaths
                If filePath.Contains("~$") Then Continue For
                Yield filePath
            Next
        End If

        If _includeDrawings Then
            Dim pattern = _searchPattern & _documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Drawing)
            filePaths = Directory.EnumerateFiles(_directoryName, pattern, options)
            For Each filePath In filePaths
                If filePath.Contains("~$") Then Continue For
                Yield filePath
            Next
        End If
    End Function
End Class
End Namespace
