' Fetches drawings from the platform for the selected documents of a custom action. Execute logs
' in once, then drops selections that fail the optional classification, lack a usable target
' folder or have no PLM id. It starts one background fetch for each remaining selection, and all
' of them share the same logged-in api and a concurrent bag of results. Continuations send
' per-selection messages back through the dispatcher captured at the start, while the calling
' thread polls the combined task and pumps events. Logout runs only after every fetch has settled,
' and a total count follows.
Imports System.Threading.Tasks
Imports System.Windows.Threading
Imports System.Threading
Imports System.IO
Imports SolbeLia.Platform.Connection.PlatformApi
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Platform.Connection
Imports System.Collections.Concurrent
Imports SolbeLia.Cad
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Represents an action step that fetches drawing(s) from
    ''' the platform based on selected document.
    ''' </summary>
    Public Class PlatformFetchDrawingActionStepImplementation
        Inherits PlatformDocumentActionStepImplementation

        Friend Sub New(section As ConnectionDocumentActionStepSection)
            MyBase.New(section)
        End Sub

        Friend Overrides Sub Execute(context As CustomActionExecutionContext, token As CancellationToken)
            Dim notificationsPresenter = context.Mode.Application.Presenter.Notifications
            Dim notifyHandler As Action(Of String) = Sub(message As String)
                                                         notificationsPresenter.Notify(message)
                                                     End Sub
            ' Captured before any task starts so that continuations running on thread pool threads
            ' can send notifications back to the thread that called Execute.
            Dim uiDispatcher = Dispatcher.CurrentDispatcher

            ' Returning here happens before login, so an empty selection never opens a platform
            ' session.
            If context.Selections.Count() = 0 Then
                notifyHandler("Failed to fetch drawing: no selections.")
                Return
            End If

            ' A concurrent bag is used because continuations of separate fetch tasks may add files
            ' at the same time.
            Dim fetchedDrawings As ConcurrentBag(Of FileInfo) = New ConcurrentBag(Of FileInfo)()

            Dim api As PlatformApi = CreateApi()
            Dim platformCredentials = CreateCredentials()
            ' Login runs on the thread pool and is waited on synchronously; any failure aborts the
            ' whole action before any fetch starts.
            Try
                Task.Run(Async Function()
                             Await api.Login(platformCredentials)
                         End Function).Wait()
            Catch ex As Exception
                notifyHandler($"Failed to login to platform: {ex.Message}")
                Return
            End Try

            'Iterate selections
            Dim tasks As List(Of Task) = New List(Of Task)()
            Dim classificationSection = context.Reference.Classification
            For Each selection In context.Selections
                Dim documentIsCompatible As Boolean = True
                ' Without a classification section, every selection counts as compatible.
                If classificationSection IsNot Nothing Then
                    documentIsCompatible = classificationSection.AppliesTo(selection, Nothing)
                End If

                If documentIsCompatible Then
                    'Fetch CAD document for platform
                    Dim targetDirectory = Path.GetDirectoryName(selection.InternalBomRow.FullPath)
                    ' Drawings are written to the folder of the selection's BOM row file; a
                    ' missing folder skips only this selection.
                    If String.IsNullOrEmpty(targetDirectory) OrElse Not Directory.Exists(targetDirectory) Then
                        notifyHandler($"Failed to fetch drawings for {selection.Id}: invalid or empty target directory.")
                        Continue For
                    End If

                    Dim documentCadDocument As IDocument = selection.InternalBomRow.ReferencedDocument.Document
                    Dim documentPlatformDocumentId As String = Nothing
                    ' Reading PLMId can throw; both a throwing read and an empty id skip this
                    ' selection with a notification.
                    Try
                        documentPlatformDocumentId = documentCadDocument.PLMId
                    Catch ex As Exception
                        notifyHandler($"Failed to fetch drawings for {selection.Id}: PLM Id for document is empty.")
                        Continue For
                    End Try

                    If String.IsNullOrEmpty(documentPlatformDocumentId) Then
                        notifyHandler($"Unable to fetch drawing: document {documentCadDocument.FileName} does not have PLM id.")
                        Continue For
                    End If


                    ' The token goes only to FetchDrawings, not to Task.Run, so cancellation is
                    ' observed inside the fetch itself.
                    Dim fetchDrawingTask = Task.Run(Async Function() As Task(Of IEnumerable(Of FileInfo))
                                                        Return Await FetchDrawings(context, api, documentPlatformDocumentId, targetDirectory, token)
                                                    End Function)

                    ' The continuation runs whatever the outcome and does not rethrow, so WhenAll
                    ' below completes even when fetches fail. A failure reports the base exception
                    ' message, and a cancellation without an exception reports "cancelled".
                    tasks.Add(fetchDrawingTask.ContinueWith(Sub(t)
                                                                If t.IsFaulted OrElse t.IsCanceled Then
                                                                    Dim reason = If(t.Exception IsNot Nothing, t.Exception.GetBaseException().Message, "cancelled")
                                                                    uiDispatcher.BeginInvoke(Sub()
                                                                                                 notifyHandler($"Failed to fetch drawings for {selection.Id}: {reason}")
                                                                                             End Sub)
                                                                    Return
                                                                End If
                                                                Dim drawings = t.Result
                                                                For Each drawingFile In drawings
                                                                    fetchedDrawings.Add(drawingFile)
                                                                Next
                                                                uiDispatcher.BeginInvoke(Sub()
                                                                                             notifyHandler($"Completed fetching {drawings.Count()} drawings for {selection.Id}")
                                                                                         End Sub)
                                                            End Sub))
                End If
            Next

            ' WhenAll over an empty list is already complete, so with no compatible selections the
            ' loop exits at once. Each Wait(500) that times out lets the presenter process pending
            ' events, which gives the queued BeginInvoke notifications a chance to run.
            Dim fetchDrawingExecutionTask = Task.WhenAll(tasks)
            While Not fetchDrawingExecutionTask.Wait(500)
                context.Application.Presenter.DoEvents()
            End While

            ' A logout failure is only reported, and the summary below still follows.
            Try
                Task.Run(Async Function()
                             Await api.Logout(platformCredentials)
                         End Function).Wait()
            Catch ex As Exception
                notifyHandler($"Failed to logout from platform: {ex.Message}")
            End Try

            ' The summary appears only if some file arrived; two selections returning 3 and 2
            ' files give "Completed fetching 5 drawings."
            If fetchedDrawings.Count > 0 Then
                Dim message = $"Completed fetching {fetchedDrawings.Count} drawings."
                notifyHandler(message)
            End If
        End Sub

        ''' <summary>
        ''' Gets the notification presenter and DocumentContextService from the application and
        ''' delegates to DocumentOperations.FetchDrawings. Existing files are replaced only when the
        ''' section's ExistingFileAction is Replace.
        ''' </summary>
        Private Async Function FetchDrawings(context As CustomActionExecutionContext, api As PlatformApi, documentId As String, targetDirectory As String, token As CancellationToken) As Task(Of IEnumerable(Of FileInfo))
            Dim appContext = context.Mode.Application.Presenter
            Dim fileService = context.Mode.Application.GetService(Of DocumentContextService)()

            Return Await DocumentOperations.FetchDrawings(api, documentId, targetDirectory, Me.Section.ExistingFileAction = ExistingFileAction.Replace, fileService, Sub(message) appContext.Notifications.Notify(message), token)
        End Function
    End Class

End Namespace
