Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Fetches the documents related to each selected document from the platform (its drawings and
    ''' the documents of its components) into the folder of the selected document.
    ''' </summary>
    Public Class PlatformFetchAllRelatedDocumentsActionStepImplementation
        Inherits PlatformDocumentActionStepImplementation

        Friend Sub New(section As ConnectionDocumentActionStepSection)
            MyBase.New(section)
        End Sub

        Friend Overrides Sub Execute(context As CustomActionExecutionContext, token As CancellationToken)
            Dim notifications = context.Mode.Application.Presenter.Notifications
            Dim notify As Action(Of String) = Sub(message) notifications.Notify(message)
            ' Messages from the fetches on pool threads are shown on this thread.
            Dim uiDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
            Dim notifyFromFetch As Action(Of String) = Sub(message) uiDispatcher.BeginInvoke(notify, message)

            If Not context.Selections.Any() Then
                notify("Failed to fetch documents: no selections.")
                Return
            End If

            Dim api = CreateApi()
            Dim credentials = CreateCredentials()
            Try
                Task.Run(Async Function()
                             Await api.Login(credentials)
                         End Function).Wait()
            Catch ex As Exception
                notify($"Failed to login to platform: {ex.Message}")
                Return
            End Try

            Dim fileService = context.Mode.Application.GetService(Of SolbeLia.Cad.DocumentContextService)()
            Dim overwrite = Me.Section.ExistingFileAction = ExistingFileAction.Replace
            Dim classification = context.Reference.Classification
            Dim fetched = 0
            Try
                For Each selection In context.Selections
                    If token.IsCancellationRequested Then Exit For
                    If classification IsNot Nothing AndAlso Not classification.AppliesTo(selection, Nothing) Then Continue For
                    Dim targetDirectory = Path.GetDirectoryName(selection.InternalBomRow.FullPath)
                    If String.IsNullOrEmpty(targetDirectory) OrElse Not Directory.Exists(targetDirectory) Then
                        notify($"Failed to fetch documents for {selection.Id}: invalid or empty target directory.")
                        Continue For
                    End If
                    Dim document As IDocument = selection.InternalBomRow.ReferencedDocument.Document
                    Dim documentId = If(document Is Nothing, Nothing, document.PLMId)
                    If String.IsNullOrEmpty(documentId) Then
                        notify($"Unable to fetch documents: document {selection.Id} does not have PLM id.")
                        Continue For
                    End If
                    Try
                        Dim files = Task.Run(Function() DocumentOperations.FetchRelatedDocuments(api, documentId, targetDirectory, overwrite, fileService, notifyFromFetch, token)).Result
                        fetched += files.Count()
                    Catch ex As Exception
                        notify($"Failed to fetch documents for {selection.Id}: {ex.GetBaseException().Message}")
                    End Try
                Next
            Finally
                Try
                    Task.Run(Async Function()
                                 Await api.Logout(credentials)
                             End Function).Wait()
                Catch ex As Exception
                    notify($"Failed to logout from platform: {ex.Message}")
                End Try
            End Try

            If fetched > 0 Then notify($"Completed fetching {fetched} documents.")
        End Sub

    End Class

End Namespace
