' Wraps the platform's "documents" endpoints to fetch document metadata, request download tickets
' and save document files to a local folder. The single-file path reads the document, sets the
' CSRF header from its result, gets a ticket for the first file, downloads it and checks its MD5
' against the stored checksum. The multi-document path asks for one zipped ticket, downloads the
' zip, extracts its entries and deletes the zip. CombineInDirectory keeps every written path
' inside the target folder.
Imports System.IO
Imports System.Web
Imports System.Net.Http
Imports System.IO.Compression

Public Class DocumentWebServices

	Inherits PlatformWebServices

#Region "Constructor"

	Sub New(ByVal parent As PlatformWebServices)
		' Shares the parent's Api client but scopes every URL built here to the "documents"
		' corpus.
		MyBase.New(parent.Api, parent.UriBuilder.WithCorpus("documents"))
	End Sub

#End Region

#Region "Get document"

	Public Async Function GetDocument(ByVal docId As String) As Task(Of DocumentResult)

		' Build URL
		Dim uri = Me.UriBuilder.WithObjectId(docId)

		' Send request
		Dim result = Await Me.Api.GetObject(Of DocumentResult)(uri)

		' Return the result
		Return result

	End Function

	Public Async Function GetDocumentFiles(ByVal docId As String) As Task(Of DocumentFileResult)

		' Build URL
		Dim uri = Me.UriBuilder.WithObjectId(docId).WithPath("files")

		' Send request
		Dim result = Await Me.Api.GetObject(Of DocumentFileResult)(uri)

		' Return the result
		Return result

	End Function

#End Region

	Public Async Function GetDownloadTicket(ByVal docId As String, ByVal fileId As String, Optional ByVal getCsrfToken As Boolean = True) As Task(Of DownloadTicketResult)

		' Get csrf token
		If getCsrfToken Then
			' Fetches a CSRF token before the PUT unless the caller already holds one.
			Await Me.Api.Application.GetCsrfToken()
		End If

		' Build URL
		Dim uri = Me.UriBuilder.WithObjectId(docId).WithPath($"files/{fileId}/DownloadTicket")

		' Send request
		Dim result = Await Me.Api.PutObject(Of DummyRequest, DownloadTicketResult)(uri, Nothing)

		' Return the result
		Return result

	End Function

	Public Async Function GetDownloadTicketForDocuments(ByVal request As DownloadDocumentsRequest, Optional ByVal getCsrfToken As Boolean = True) As Task(Of DownloadTicketResult)

		' Get csrf token
		If getCsrfToken Then
			Await Me.Api.Application.GetCsrfToken()
		End If

		' Build URL
		Dim zipName = String.Format("{0}.zip", Guid.NewGuid().ToString)
		' The zip name is a fresh GUID per call and travels only in the query string.
		Dim uri = Me.UriBuilder.WithPath($"DownloadTicket?zipFiles=True&zipName={zipName}&fileStream=False")

		' Send request
		Dim result = Await Me.Api.PutObject(Of DownloadDocumentsRequest, DownloadTicketResult)(uri, request)

		' Return the result
		Return result

	End Function

	Public Async Function DownloadDocuments(ByVal documentIds As IEnumerable(Of String), ByVal targetDirectory As String) As Task(Of IEnumerable(Of FileInfo))

		' Get the ticket
		Dim request = New DownloadDocumentsRequest() With {
			.Data = documentIds.Select(Function(id) New GenericPlatformObject() With {
				.Id = id
			}).ToArray()
		}
		Dim ticketResult = Await Me.GetDownloadTicketForDocuments(request)
		' An empty ticket list yields Nothing rather than an empty collection.
		If ticketResult.Data.Count = 0 Then Return Nothing

		' Download the file
		Dim ticketUrl = ticketResult.Data.First.DataElements.TicketUrl
		' Uses a second GUID, so the local zip name differs from the name sent in the ticket
		' request.
		Dim zipName = String.Format("{0}.zip", Guid.NewGuid().ToString)
		Dim zipPath = Path.Combine(targetDirectory, zipName)
		Dim response = Await Me.Api.HttpClient.GetAsync(ticketUrl)
		Using fileStream = File.Create(zipPath)
			Await response.Content.CopyToAsync(fileStream)
		End Using

		' Check if file exists
		If Not File.Exists(zipPath) Then
			Return Nothing
		End If

		' Decompress and read extracted files
		Dim fileList = New List(Of FileInfo)
		Using archive = ZipFile.OpenRead(zipPath)
			For Each entry In archive.Entries
				' Only the entry's bare name is used, so folders inside the zip are flattened and
				' same-named entries overwrite each other.
				Dim entryPath = CombineInDirectory(targetDirectory, entry.Name)
				entry.ExtractToFile(entryPath, True)
				fileList.Add(New FileInfo(entryPath))
			Next
		End Using
		' Runs after the Using block has closed the archive, so the file handle is released before
		' deletion.
		File.Delete(zipPath)

		' Return the file list
		Return fileList

	End Function

	Public Async Function DownloadDocument(ByVal docId As String, ByVal targetDirectory As String) As Task(Of FileInfo)

		' Get files
		Dim documentResult = Await Me.GetDocument(docId)
		If documentResult.Data.Count = 0 Then Return Nothing
		Dim document = documentResult.Data.First
		' Only the first document and its first file are considered; no files means Nothing.
		If document.RelatedData.Files Is Nothing OrElse
		   document.RelatedData.Files.Count = 0 Then Return Nothing
		Dim docFile = document.RelatedData.Files.First

		' Read csrf token from headers
		If documentResult.Csrf IsNot Nothing Then
			' Removing first keeps the header at one value when this runs repeatedly.
			Me.Api.HttpClient.DefaultRequestHeaders.Remove("ENO_CSRF_TOKEN")
			Me.Api.HttpClient.DefaultRequestHeaders.Add("ENO_CSRF_TOKEN", documentResult.Csrf.Value)
		End If

		' Get download ticket
		Dim ticketResult = Await Me.GetDownloadTicket(docId, docFile.Id)
		If ticketResult.Data.Count = 0 Then Return Nothing
		Dim dataElement = ticketResult.Data.First.DataElements
		Dim ticketUrl = dataElement.TicketUrl
		Dim fileName = dataElement.FileName

		' Download the file
		Dim filePath = CombineInDirectory(targetDirectory, fileName)
		Dim response = Await Me.Api.HttpClient.GetAsync(ticketUrl)
		Using fileStream = File.Create(filePath)
			Await response.Content.CopyToAsync(fileStream)
		End Using

		' Validate the file checksum
		Dim checkSum = docFile.DataElements.FileChecksum.Substring(5)
		Using md5 = System.Security.Cryptography.MD5.Create
		Using stream = File.OpenRead(filePath)
			Dim hash = md5.ComputeHash(stream)
			' Bytes 0A FF become "0A-FF", then "0aff", matching a lowercase hex checksum.
			Dim hashString = BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
			' On a mismatch the downloaded file is left on disk before the exception propagates.
			If hashString <> checkSum Then Throw New InvalidDataException($"Checksum mismatch: {hashString} <> {checkSum}")
		End Using
		End Using

		' Return the file info
		Return New FileInfo(filePath)

	End Function

	Private Shared Function CombineInDirectory(ByVal targetDirectory As String, ByVal fileName As String) As String
		Dim combined = Path.Combine(targetDirectory, fileName)
		' An empty target directory resolves to the current directory.
		Dim basePath = Path.GetFullPath(If(String.IsNullOrEmpty(targetDirectory), ".", targetDirectory))
		' The trailing separator stops "C:\out" from accepting "C:\outer\x".
		Dim prefix = basePath.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
		' For "C:\out" and "..\x.txt" the full path "C:\x.txt" fails the prefix test and throws.
		If Not Path.GetFullPath(combined).StartsWith(prefix, StringComparison.OrdinalIgnoreCase) Then
			Throw New InvalidDataException($"File name points outside the target directory: {fileName}")
		End If
		Return combined
	End Function

End Class
