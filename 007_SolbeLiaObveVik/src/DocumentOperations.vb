Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports SolbeLia.Platform.Connection

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Fetches documents related to a platform document (its engineering item's drawings and the
    ''' documents of its components) into a local folder.
    ''' </summary>
    Friend Module DocumentOperations

        ''' <summary>
        ''' Downloads the drawings of the engineering item of the document.
        ''' </summary>
        Friend Async Function FetchDrawings(api As PlatformApi, documentId As String, targetDirectory As String, overwrite As Boolean,
                                            fileService As SolbeLia.Cad.DocumentContextService, notify As Action(Of String), token As CancellationToken) As Task(Of IEnumerable(Of FileInfo))
            Dim engineeringItemId = Await GetEngineeringItemId(api, documentId, notify)
            If engineeringItemId Is Nothing Then Return Enumerable.Empty(Of FileInfo)()
            Dim drawings = Await api.RelNav.GetDrawings(engineeringItemId)
            Return Await Download(api, Ids(drawings), targetDirectory, overwrite, token)
        End Function

        ''' <summary>
        ''' Downloads the drawings of the document's engineering item and the documents (with their
        ''' drawings) of its components.
        ''' </summary>
        Friend Async Function FetchRelatedDocuments(api As PlatformApi, documentId As String, targetDirectory As String, overwrite As Boolean,
                                                    fileService As SolbeLia.Cad.DocumentContextService, notify As Action(Of String), token As CancellationToken) As Task(Of IEnumerable(Of FileInfo))
            Dim engineeringItemId = Await GetEngineeringItemId(api, documentId, notify)
            If engineeringItemId Is Nothing Then Return Enumerable.Empty(Of FileInfo)()
            Dim documentIds As New List(Of String)(Ids(Await api.RelNav.GetDrawings(engineeringItemId)))
            For Each componentId In Ids(Await api.RelNav.GetComponents(engineeringItemId))
                If token.IsCancellationRequested Then Exit For
                documentIds.AddRange(Ids(Await api.RelNav.GetCadDocument(componentId)))
                documentIds.AddRange(Ids(Await api.RelNav.GetDrawings(componentId)))
            Next
            Return Await Download(api, documentIds.Distinct().ToList(), targetDirectory, overwrite, token)
        End Function

        Private Async Function GetEngineeringItemId(api As PlatformApi, documentId As String, notify As Action(Of String)) As Task(Of String)
            Dim engineeringItem = Ids(Await api.RelNav.GetEngineeringItem(documentId)).FirstOrDefault()
            If engineeringItem Is Nothing Then notify?.Invoke($"No engineering item found for document {documentId}.")
            Return engineeringItem
        End Function

        Private Function Ids(result As GetEcosystemResult) As IEnumerable(Of String)
            If result Is Nothing OrElse result.Objects Is Nothing Then Return Enumerable.Empty(Of String)()
            Return result.Objects.Where(Function(o) o IsNot Nothing AndAlso Not String.IsNullOrEmpty(o.Id)).Select(Function(o) o.Id).ToList()
        End Function

        ''' <summary>
        ''' The files are downloaded into a folder of their own first; a file that already exists in
        ''' the target directory is replaced only with overwrite.
        ''' </summary>
        Private Async Function Download(api As PlatformApi, documentIds As IEnumerable(Of String), targetDirectory As String, overwrite As Boolean, token As CancellationToken) As Task(Of IEnumerable(Of FileInfo))
            Dim result As New List(Of FileInfo)
            If Not documentIds.Any() OrElse token.IsCancellationRequested Then Return result
            Dim downloadDirectory = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
            Directory.CreateDirectory(downloadDirectory)
            Try
                Dim downloaded = Await api.Modeler.Documents.DownloadDocuments(documentIds, downloadDirectory)
                If downloaded Is Nothing Then Return result
                For Each file In downloaded
                    Dim targetPath = Path.Combine(targetDirectory, file.Name)
                    If IO.File.Exists(targetPath) AndAlso Not overwrite Then Continue For
                    IO.File.Copy(file.FullName, targetPath, True)
                    result.Add(New FileInfo(targetPath))
                Next
            Finally
                Directory.Delete(downloadDirectory, True)
            End Try
            Return result
        End Function

    End Module

End Namespace
