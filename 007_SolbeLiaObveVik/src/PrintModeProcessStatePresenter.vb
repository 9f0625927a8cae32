Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Runs the batch process of print mode: the outputs of the checked rows, one document after
    ''' the other. The batch is saved after every step, so a run that stops (a crash, a cancel) is
    ''' taken up again from its latest BatchExport: finished documents are not done again.
    ''' </summary>
    Public Class PrintModeProcessStatePresenter
        Inherits BatchModeStatePresenter

        Private ReadOnly _batchProcessPresenter As BatchProcessPresenter
        Private ReadOnly _cancelCommand As Library.SimpleCommand
        Private _cancellation As CancellationTokenSource

        Friend Sub New(modePresenter As PrintModePresenter)
            MyBase.New(modePresenter)
            _batchProcessPresenter = New BatchProcessPresenter(modePresenter)
            _cancelCommand = New Library.SimpleCommand(ServiceContainer, AddressOf Cancel) With {.CanExecute = True}
        End Sub

        Public ReadOnly Property BatchProcess As BatchProcessPresenter
            Get
                Return _batchProcessPresenter
            End Get
        End Property

        Public ReadOnly Property CancelCommand As Library.SimpleCommand
            Get
                Return _cancelCommand
            End Get
        End Property

        Public Sub Cancel()
            _cancellation?.Cancel()
        End Sub

        ''' <summary>
        ''' A run started with Apply makes a new batch from the checked rows; otherwise (HomeMode
        ''' after a crash) the latest unfinished batch is taken up again.
        ''' </summary>
        Friend Overrides Sub Enter()
            Dim presenter = DirectCast(ModePresenter, PrintModePresenter)
            Dim mode = DirectCast(presenter.Mode, PrintMode)
            Dim batch As BatchExport = Nothing
            If presenter.StartNewBatch Then
                presenter.StartNewBatch = False
            Else
                batch = BatchExport.GetLatest()
                If batch IsNot Nothing AndAlso (batch.IsCompleted OrElse batch.Steps Is Nothing) Then batch = Nothing
            End If
            If batch Is Nothing Then batch = CreateBatchExport(presenter, mode)

            Dim profile = mode.Application.Profile.Root.FindChild(Of PrintProfileSection)(batch.BatchProfileRef)
            Dim documentContext As IDocumentContext
            If profile IsNot Nothing AndAlso profile.PrintInBackground Then
                documentContext = mode.StartNewCadSession(profile.HideBackgroundProcess, profile.MaximizeBackgroundProcess, profile.BackgroundProcessWindowWidth, profile.BackgroundProcessWindowHeight)
            ElseIf mode.ActiveDocument IsNot Nothing AndAlso mode.ActiveDocument.Document IsNot Nothing Then
                documentContext = mode.ActiveDocument.Document.Context
            Else
                documentContext = mode.DocumentContextService.GetContext(DocumentContextType.CadSession)
            End If

            _cancellation = New CancellationTokenSource()
            Dim succeeded = Run(batch, mode, documentContext, _cancellation.Token)
            presenter.ChangeState(If(succeeded, presenter.CreateFinalStatePresenter(), presenter.CreateErrorStatePresenter()))
        End Sub

        ''' <summary>
        ''' Runs the batch's steps that are not done yet; False when a step stopped it with a
        ''' failure. The batch records its progress in its file as it goes.
        ''' </summary>
        Friend Function Run(batch As BatchProcess, mode As BatchMode, documentContext As IDocumentContext, token As CancellationToken) As Boolean
            ModePresenter.LastBatchProcess = batch
            For Each batchStep In batch.EnumerateSteps()
                _batchProcessPresenter.Items.Add(New BatchProcessStepPresenter(_batchProcessPresenter, batchStep))
            Next
            Using context As New BatchProcessExecutionContext()
                context.SetObject(Of BatchMode)(mode)
                context.SetObject(Of BatchExport)(TryCast(batch, BatchExport))
                context.SetObject(Of CancellationTokenSource)(_cancellation)
                context.SetObject(Of Action)("DoEvents", AddressOf DoEvents)
                context.SetObject(Of IDocumentContext)("DocumentContext", documentContext)
                context.SetObject(Of String)("ReferencedConfigurationName", batch.ReferencedConfigurationName)
                batch.Initialize(context)
                If Not batch.Started.HasValue Then batch.Started = Date.Now
                batch.Failed = Nothing
                batch.Save()
                Try
                    For Each batchStep In batch.Steps
                        If token.IsCancellationRequested Then Exit For
                        If batchStep.IsCompleted AndAlso (batchStep.Steps Is Nothing OrElse batchStep.Steps.Length = 0) Then
                            OnStepEnded(context, batchStep)
                            Continue For
                        End If
                        batchStep.Execute(context, token, AddressOf OnStepStarted, Sub(s) OnStepEnded(context, s), AddressOf OnStepFailed)
                        batch.Save()
                    Next
                    If Not token.IsCancellationRequested Then batch.Completed = Date.Now
                    Return True
                Catch ex As Exception
                    batch.Failed = Date.Now
                    batch.ErrorMessage = ex.Message
                    batch.StackTrace = ex.StackTrace
                    mode.Application.SubmitError(Me, "Batch process failed: {0}", ex.Message)
                    Return False
                Finally
                    batch.Terminate(context)
                    batch.Save()
                End Try
            End Using
        End Function

        ''' <summary>
        ''' Runs the batch profile's pre-process activity on the files; True when the activity
        ''' aborted or failed, so that the batch stops.
        ''' </summary>
        Friend Function RunPreProcessTask(token As CancellationToken, files As FileInfo()) As Boolean
            Dim mode = DirectCast(ModePresenter.Mode, BatchMode)
            Dim profile = ModePresenter.SelectedProfile
            Dim batch = ModePresenter.LastBatchProcess
            If batch IsNot Nothing Then profile = If(mode.Application.Profile.Root.FindChild(Of BatchModeProfileSection)(batch.BatchProfileRef), profile)
            Dim activitySection = profile?.PreProcessActivity
            If activitySection Is Nothing OrElse Not mode.Activities.ContainsKey(activitySection.Id) Then Return False
            Dim stop_ = False
            Dim arguments As New Dictionary(Of String, Object)
            If mode.Application.CommandLineArguments IsNot Nothing Then
                For Each argument In mode.Application.CommandLineArguments
                    arguments(argument.Key) = argument.Value
                Next
            End If
            arguments("Files") = files
            mode.RunWorkflowActivity(mode.Activities(activitySection.Id), activitySection.CreatedByFeature, arguments, Nothing,
                                     Sub(aborted, message, outputs)
                                         stop_ = aborted
                                         If aborted AndAlso Not String.IsNullOrEmpty(message) Then mode.Application.SubmitError(Me, message)
                                     End Sub,
                                     Nothing,
                                     Sub(ex)
                                         stop_ = True
                                         mode.Application.SubmitError(Me, "Pre-process activity failed: {0}", ex.Message)
                                     End Sub,
                                     token, False)
            Return stop_
        End Function

        Private Function FindStepPresenter(batchStep As BatchProcessStep) As BatchProcessStepPresenter
            Return _batchProcessPresenter.Items.FirstOrDefault(Function(p) p.Step Is batchStep)
        End Function

        Private Sub OnStepStarted(batchStep As BatchProcessStep)
            Dim stepPresenter = FindStepPresenter(batchStep)
            If stepPresenter IsNot Nothing Then
                stepPresenter.Status = BatchProcessStepStatus.Running
                _batchProcessPresenter.OnStepStarted(stepPresenter)
            End If
            ReportOutput(batchStep, OutputTypeStatus.InProgress, Nothing)
        End Sub

        ''' <summary>
        ''' Also called for the steps a resumed batch had finished before: their PDF files are
        ''' listed again, so that a later combine step still finds them.
        ''' </summary>
        Private Sub OnStepEnded(context As BatchProcessExecutionContext, batchStep As BatchProcessStep)
            Dim stepPresenter = FindStepPresenter(batchStep)
            If stepPresenter IsNot Nothing Then
                stepPresenter.Status = If(batchStep.IsSkipped, BatchProcessStepStatus.Skipped, BatchProcessStepStatus.Completed)
                _batchProcessPresenter.OnStepCompleted(stepPresenter)
            End If
            Dim pdfStep = TryCast(batchStep, ExportPdfBatchProcessStep)
            If pdfStep IsNot Nothing AndAlso pdfStep.IsCompleted Then
                Dim pdfFiles = context.GetObject(Of Dictionary(Of String, List(Of FileInfo)))("PdfFiles")
                If pdfFiles IsNot Nothing Then
                    Dim files As List(Of FileInfo) = Nothing
                    If Not pdfFiles.TryGetValue(pdfStep.DefinitionRef, files) Then
                        files = New List(Of FileInfo)
                        pdfFiles.Add(pdfStep.DefinitionRef, files)
                    End If
                    If Not files.Any(Function(f) String.Equals(f.FullName, Path.GetFullPath(pdfStep.TargetFileName), StringComparison.OrdinalIgnoreCase)) Then
                        files.Add(New FileInfo(pdfStep.TargetFileName))
                    End If
                End If
            End If
            ReportOutput(batchStep, If(batchStep.IsSkipped, OutputTypeStatus.CompleteInfo, OutputTypeStatus.Complete), Nothing)
        End Sub

        Private Sub OnStepFailed(batchStep As BatchProcessStep)
            Dim stepPresenter = FindStepPresenter(batchStep)
            If stepPresenter IsNot Nothing Then
                stepPresenter.Status = BatchProcessStepStatus.Failed
                _batchProcessPresenter.OnStepFailed(stepPresenter)
            End If
            ReportOutput(batchStep, OutputTypeStatus.Error, batchStep.ErrorMessage)
        End Sub

        ''' <summary>
        ''' Tells the output presenter of the row (by the step's PresenterId) how its output is
        ''' doing.
        ''' </summary>
        Private Sub ReportOutput(batchStep As BatchProcessStep, status As OutputTypeStatus, message As String)
            Dim outputStep = TryCast(batchStep, ExportDocumentBatchProcessStepBase)
            If outputStep Is Nothing OrElse String.IsNullOrEmpty(outputStep.PresenterId) Then Return
            Dim grid = ModePresenter.ActiveGrid
            If grid Is Nothing Then Return
            Dim fileStep = TryCast(batchStep, ExportDocumentBatchProcessStep)
            grid.ReportOutputStatus(outputStep.PresenterId, If(fileStep Is Nothing, Nothing, fileStep.TargetFileName), status, message)
        End Sub

        ''' <summary>
        ''' Makes the batch of the checked rows: for each row its document is opened, the batch
        ''' profile's custom actions run on it and its outputs are written; combined PDF files are
        ''' made at the end, after every PDF they take in.
        ''' </summary>
        Private Shared Function CreateBatchExport(presenter As PrintModePresenter, mode As PrintMode) As BatchExport
            Dim profile = presenter.SelectedProfile
            Dim batch = BatchExport.CreateNew()
            batch.ObveVikProfilePath = mode.Application.Profile.FullPath
            If mode.ModeSection IsNot Nothing Then
                batch.ModeRef = mode.ModeSection.Id
                batch.ModeName = mode.ModeSection.Name
            End If
            If profile IsNot Nothing Then
                batch.Name = profile.Name
                batch.Description = profile.Description
                batch.BatchProfileRef = profile.Id
                batch.BatchProfileName = profile.Name
            End If
            Dim root = mode.ActiveDocument
            If root IsNot Nothing Then
                batch.ReferencedDocumentPath = root.FullPath
                batch.ReferencedConfigurationName = root.ConfigurationName
            End If

            Dim steps As New List(Of BatchProcessStep)
            Dim finalSteps As New List(Of BatchProcessStep)
            If profile IsNot Nothing AndAlso profile.PreProcessActivity IsNot Nothing Then
                steps.Add(New RunPreProcessActivityBatchProcessStep With {.ActivityRef = profile.PreProcessActivity.Id, .ActivityName = profile.PreProcessActivity.Name})
            End If
            Dim grid = presenter.ActiveGrid
            If grid IsNot Nothing Then
                For Each row In grid.EnumerateItems().OfType(Of ItemItemPresenter)().Where(Function(r) r.IsChecked)
                    Dim reference = row.ReferencedConfiguration
                    If reference Is Nothing OrElse String.IsNullOrEmpty(reference.FullPath) Then Continue For
                    Dim documentSteps As New List(Of BatchProcessStep) From {
                        New OpenDocumentBatchProcessStep With {.FileName = reference.FullPath, .ConfigurationName = reference.ConfigurationName},
                        New StoreActiveSheetNameBatchProcessStep()
                    }
                    If profile IsNot Nothing Then documentSteps.Add(New RunCustomActionStepsBatchProcessStep With {.ProfileRef = profile.Id})
                    For Each output In presenter.GetProcessStepItems(row).OfType(Of PrintModeOutputTypePresenter)()
                        For Each outputStep In output.CreateBatchProcessSteps()
                            If TypeOf outputStep Is CombinePdfFilesBatchProcessStep Then finalSteps.Add(outputStep) Else documentSteps.Add(outputStep)
                        Next
                    Next
                    documentSteps.Add(New RestoreActiveSheetNameBatchProcessStep())
                    documentSteps.Add(New CloseDocumentBatchProcessStep With {.FileName = reference.FullPath})
                    Dim parentReference = If(row.ParentItem Is Nothing, root, row.ParentItem.ReferencedConfiguration)
                    steps.Add(New ExportBatchProcessStep With {
                        .Name = reference.FileName,
                        .Description = reference.FullPath,
                        .Key = row.Id,
                        .ParentDocumentPath = If(parentReference Is Nothing, Nothing, parentReference.FullPath),
                        .ReferencedConfigurationName = reference.ConfigurationName,
                        .Steps = documentSteps.ToArray()
                    })
                Next
            End If
            steps.AddRange(finalSteps)
            If finalSteps.Count > 0 Then steps.Add(New DeleteCombinedPdfFilesBatchProcessStep())
            batch.Steps = steps.ToArray()
            batch.Save()
            Return batch
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _cancellation IsNot Nothing Then
                _cancellation.Dispose()
                _cancellation = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Asks the user to close the documents the batch needs closed before it starts.
        ''' </summary>
        Public Class PromptForClosingDocumentsPresenter
            Inherits Library.PresenterBase

            Private ReadOnly _documents As IEnumerable(Of String)

            Public Sub New(parent As PrintModeProcessStatePresenter, documents As IEnumerable(Of String))
                MyBase.New(parent.ServiceContainer)
                _documents = documents
            End Sub

            Public ReadOnly Property Documents As IEnumerable(Of String)
                Get
                    Return _documents
                End Get
            End Property

        End Class

    End Class

End Namespace
