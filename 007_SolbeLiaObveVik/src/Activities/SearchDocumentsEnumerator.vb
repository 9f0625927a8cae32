Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

    Partial Public Class SearchDocumentsEnumerator

        Private Iterator Function EnumerateFileNames() As IEnumerable(Of String)

            Dim searchOption As System.IO.SearchOption

            ' One setting governs the depth of all three searches.
            If Me._includeSubdirectories Then

                searchOption = IO.SearchOption.AllDirectories

            Else

                searchOption = IO.SearchOption.TopDirectoryOnly

            End If

            Dim fileNames() As String = {}

            ' Results come in order: parts, then assemblies, then drawings, each streamed lazily
            ' as the directory is walked.
            If Me._includeParts Then

                ' The extension is appended to the user pattern, so "Bracket*" becomes "Bracket*"
                ' followed by the part extension.
                Dim searchPattern As String = $"{Me._searchPattern}{Me._documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Part)}"
                Dim EnumerateFiles As IEnumerable(Of String) = IO.Directory.EnumerateFiles(Me._directoryName, searchPattern, searchOption)

                For Each fileName In EnumerateFiles

                    ' Parts skip any path containing "~", while assemblies and drawings skip only
                    ' paths containing "~$".
                    If fileName.Contains("~") Then Continue For

                    Yield fileName

                Next

            End If

            If Me._includeAssemblies Then

                Dim searchPattern As String = $"{Me._searchPattern}{Me._documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Assembly)}"
                Dim EnumerateFiles As IEnumerable(Of String) = IO.Directory.EnumerateFiles(Me._directoryName, searchPattern, searchOption)

                For Each fileName In EnumerateFiles

                    If fileName.Contains("~$") Then Continue For

                    Yield fileName

                Next

            End If

            If Me._includeDrawings Then

                Dim searchPattern As String = $"{Me._searchPattern}{Me._documentManagerMode.DocumentContextService.GetFileExtension(DocumentType.Drawing)}"
                Dim EnumerateFiles As IEnumerable(Of String) = IO.Directory.EnumerateFiles(Me._directoryName, searchPattern, searchOption)

                For Each fileName In EnumerateFiles

                    If fileName.Contains("~$") Then Continue For

                    Yield fileName

                Next

            End If

        End Function

    End Class

End Namespace
