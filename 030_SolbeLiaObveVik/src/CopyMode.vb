' Runs the copy workflow for a CAD document tree. A DocumentReader collects the root document and
' its references, then a chain of TaskListWorker stages checks library status, generates numbers
' and file names, validates them, copies files, commits parameters and updates references. Each
' stage is observed on the Dispatcher. Its completion handler disposes the subscription, checks
' termination, cancellation and _stopAtWorker, then subscribes and starts the next stage. The
' entry points differ in where the chain begins, where _stopAtWorker ends it and which workers set
' the progress step. A cancelled copy switches to the delete worker to remove copied files.
Imports System.ComponentModel
Imports System.IO
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Windows
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.CopyModeAutomation
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports SolbeLia.Interfaces.Extensions
Imports SolbeLia.Library
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration

<ModeAttribute>
Public Class CopyMode
  Inherits Mode

#Region "Fields"

  ''' <summary>
  ''' The stage whose feed is currently subscribed. IsWorking is derived from it, and
  ''' NotifyOnCompleted clears it so that a new run can start.
  ''' </summary>
  Private _currentWorker As IWorker(Of IFeed)
  ''' <summary>
  ''' Completion handlers compare this with the stage that just finished. When they match, the chain
  ''' ends with NotifyOnCompleted instead of starting the next stage. HandleValidateFeed moves it to
  ''' the validation stage when a file name error is reported.
  ''' </summary>
  Private _stopAtWorker As IWorker(Of IFeed)
  ''' <summary>
  ''' Subscription to the current stage. Each completion handler disposes it before subscribing to
  ''' the next stage, so only one stage at a time delivers feeds to this mode.
  ''' </summary>
  Private _currentWorkerSubscription As IDisposable

  Private ReadOnly _documentReader As DocumentReader
  Private ReadOnly _libraryComponentWorker As TaskListWorker
  Private ReadOnly _parameterWorker As TaskListWorker
  Private ReadOnly _numberWorker As TaskListWorker
  Private ReadOnly _fileNameWorker As TaskListWorker
  Private ReadOnly _validateWorker As TaskListWorker
  Private ReadOnly _copyDocumentWorker As TaskListWorker
  Private ReadOnly _updateReferencesWorker As TaskListWorker
  Private ReadOnly _deleteWorker As TaskListWorker


  ''' <summary>
  ''' First DocumentPresenter created after a Reset. File name and parameter tasks receive it
  ''' alongside each document, and it is the document opened after copying.
  ''' </summary>
  Private _rootDocumentPresenter As DocumentPresenter

  Private ReadOnly _translationProvider As ITranslationProvider

  Private _isTerminated As Boolean
  Private ReadOnly _documents As New DocumentDictionary
  Private _profile As New Profile

  Private _operationToPerform As CopyOperation = CopyOperation.Copy
  Private _targetDirectoryName As String

  Private _openCopiedDocument As Boolean
  Private _includeDrawings As Boolean

  ''' <summary>
  ''' Copied onto each document presenter as CopyWithOriginalFileName when that document's library
  ''' status arrives.
  ''' </summary>
  Private _copyLibraryComponents As Boolean

  ''' <summary>
  ''' Percentage added for each executed task, derived by CalculateProgressStep from the tasks in
  ''' _workersToRun.
  ''' </summary>
  Private _progressStep As Double

  ''' <summary>
  ''' Stages whose task counts set _progressStep for the current run.
  ''' </summary>
  Private _workersToRun As IEnumerable(Of ITaskListWorker)

  ''' <summary>
  ''' Set by Cancel and cleared at the end of NotifyOnCompleted. While set, feed and error handlers
  ''' return early and each completion handler ends the chain.
  ''' </summary>
  Private _isCancelled As Boolean

#End Region

#Region "Constructors"

  Public Sub New(application As IApplication)

    MyBase.New(application)

    Me._translationProvider = EnterpriseLibraryContainer.Current.GetInstance(Of ITranslationProvider)()

    ' _documents is already set by its field initializer here, so the reader works on the same
    ' dictionary that Documents exposes and Terminate disposes.
    Me._documentReader = New DocumentReader(Documents)
    Me._libraryComponentWorker = New TaskListWorker("Check library document status")
    Me._numberWorker = New TaskListWorker("Generate new document numbers")
    Me._fileNameWorker = New TaskListWorker("Generate new directory- and filenames")
    Me._validateWorker = New TaskListWorker("Validate filenames")
    Me._copyDocumentWorker = New TaskListWorker("Copy the documents")
    Me._parameterWorker = New TaskListWorker("Commit parameters")
    Me._updateReferencesWorker = New TaskListWorker("Update external references")
    Me._deleteWorker = New TaskListWorker("Delete documents in case of cancelled process")

    ' Reset must follow the worker construction because it clears their task lists and creates the
    ' presenter and the validation task.
    Reset()

  End Sub

#End Region

#Region "Properties"

  Public ReadOnly Property IsTerminated As Boolean
    Get
      Return Me._isTerminated
    End Get
  End Property

  Public ReadOnly Property Documents As DocumentDictionary
    Get
      Return Me._documents
    End Get
  End Property

  Public ReadOnly Property Profile As Profile
    Get
      Return Me._profile
    End Get
  End Property

  Public Property OperationToPerform As CopyOperation
    Get
      Return Me._operationToPerform
    End Get
    Set(value As CopyOperation)
      Me._operationToPerform = value
    End Set
  End Property

  ''' <summary>
  ''' This and the following reader options are held by _documentReader, not by this mode, so they
  ''' persist across Reset, which does not replace the reader.
  ''' </summary>
  Public Property RootDocumentPath As String
    Get
      Return Me._documentReader.RootDocumentPath
    End Get
    Set(value As String)
      Me._documentReader.RootDocumentPath = value
    End Set
  End Property

  Public Property TargetDirectoryName As String
    Get
      Return Me._targetDirectoryName
    End Get
    Set(value As String)
      ' PropertyChanged is raised only for a real change. Activate assigns the field directly, so
      ' loading the saved directory raises no notification.
      If value = Me._targetDirectoryName Then
        Return
      End If
      Me._targetDirectoryName = value
      OnPropertyChanged(New PropertyChangedEventArgs(NameOf(TargetDirectoryName)))
    End Set
  End Property

  Public Property IncludeReferencedDocuments As Boolean
    Get
      Return Me._documentReader.IncludeReferencedDocuments
    End Get
    Set(value As Boolean)
      Me._documentReader.IncludeReferencedDocuments = value
    End Set
  End Property

  Public Property RecurseReferencedDocuments As Boolean
    Get
      Return Me._documentReader.RecurseReferencedDocuments
    End Get
    Set(value As Boolean)
      Me._documentReader.RecurseReferencedDocuments = value
    End Set
  End Property

  Public Property IncludeSuppressedComponents As Boolean
    Get
      Return Me._documentReader.IncludeSuppressedComponents
    End Get
    Set(value As Boolean)
      Me._documentReader.IncludeSuppressedComponents = value
    End Set
  End Property

  Public Property OpenCopiedDocument As Boolean
    Get
      Return Me._openCopiedDocument
    End Get
    Set(value As Boolean)
      Me._openCopiedDocument = value
    End Set
  End Property

  Public Property SearcDrawingsInDocumentFolder As Boolean
    Get
      Return Me._documentReader.FindDrawingsInDocumentFolder
    End Get
    Set(value As Boolean)
      Me._documentReader.FindDrawingsInDocumentFolder = value
    End Set
  End Property

  Public Property SearchDrawingsInSubFolders As Boolean
    Get
      Return Me._documentReader.FindDrawingsInSubFolder
    End Get
    Set(value As Boolean)
      Me._documentReader.FindDrawingsInSubFolder = value
    End Set
  End Property

  ''' <summary>
  ''' Lists the eight task list workers in pipeline order, delete stage last; the document reader is
  ''' not included.
  ''' </summary>
  Public ReadOnly Property Workers As IEnumerable(Of ITaskListWorker)
    Get
      Return {Me._libraryComponentWorker, Me._numberWorker, Me._fileNameWorker, Me._validateWorker, Me._copyDocumentWorker,
                    Me._parameterWorker, Me._updateReferencesWorker, Me._deleteWorker}
    End Get
  End Property

#End Region

#Region "Method overrides"

  Public Overrides Sub Activate()

    MyBase.Activate()

  End Sub

  Public Overrides Sub Activate(parameters() As Object)

    MyBase.Activate(parameters)

    ' TryCast leaves the saved directory and profile unused when the host supplies another
    ' settings type.
    Dim resource = TryCast(Application.Settings, SettingResource)
    If resource IsNot Nothing Then
      ' get last used target directory
      Me._targetDirectoryName = resource.Sections("CopyMode").Settings("TargetDirectoryName").Value

      ' load last used profile
      Dim profilePath = resource.Sections("Copy").Settings("ActiveCopyProfile").Value

      ' A profile is loaded only when a path was saved and that file still exists, because
      ' LoadProfile throws if the file no longer exists.
      If Not String.IsNullOrEmpty(profilePath) AndAlso File.Exists(profilePath) Then
        LoadProfile(profilePath)
      End If
    End If

    ' Reading starts after any saved profile is loaded, so the number tasks created per document
    ' get that profile's generators.
    ReadDocument()

  End Sub

  Public Overrides Sub Terminate()

    ' Set first so that feed, error and completion handlers still queued on the Dispatcher return
    ' early or only finish the chain.
    Me._isTerminated = True

    If Me._currentWorker IsNot Nothing AndAlso Me._currentWorker.IsWorking Then
      Me._currentWorker.Cancel()
      ' LastOrDefault blocks until the cancelled worker's sequence ends, so no stage is still
      ' running when files are deleted and the workers are disposed.
      Me._currentWorker.LastOrDefault()

      Me._currentWorker = Nothing
      ' Clearing _currentWorker keeps IsWorking false. Copied files are then removed
      ' synchronously, before the workers are disposed below.
      DeleteCopiedFilesAndWait()
    End If

    Me._documentReader.Dispose()
    Me._libraryComponentWorker.Dispose()
    Me._numberWorker.Dispose()
    Me._fileNameWorker.Dispose()
    Me._validateWorker.Dispose()
    Me._copyDocumentWorker.Dispose()
    Me._parameterWorker.Dispose()
    Me._updateReferencesWorker.Dispose()
    Me._deleteWorker.Dispose()

    Me._rootDocumentPresenter = Nothing

    ' The presenter is cleared before disposal, so handlers that check for a presenter skip UI
    ' updates from here on.
    Dim presenter = Me.Presenter
    Me.Presenter = Nothing
    presenter.Dispose()

    Me._documents.Dispose()

    ' DirectCast throws if the settings are not a SettingResource. The directory saved here is
    ' what Activate reads back.
    Dim resource = DirectCast(Me.Application.Settings, SettingResource)
    resource.Sections("CopyMode").Settings("TargetDirectoryName").Value = Me._targetDirectoryName

    MyBase.Terminate()

  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' Sums the tasks of every worker in _workersToRun and splits 100 percent across them. Example:
  ''' three documents read with no profile loaded give three library, three number and three file
  ''' name tasks, plus one validation task. That is 10 tasks, so each executed task adds 10.
  ''' </summary>
  Private Sub CalculateProgressStep()

    Dim taskCount As Integer

    For Each worker As ITaskListWorker In Me._workersToRun
      taskCount += worker.Tasks.Count
    Next

    ' With no tasks the step is zero, which avoids a division by zero and leaves the progress bar
    ' unchanged.
    If taskCount > 0 Then
      Me._progressStep = 100 / taskCount
    Else
      Me._progressStep = 0
    End If

  End Sub

  ''' <summary>
  ''' Requires an existing file and replaces the profile object instead of merging into it. The
  ''' number worker is cleared, so per-document number tasks from an earlier read are dropped. File
  ''' name tasks created earlier still hold the previous Profile object.
  ''' </summary>
  Friend Sub LoadProfile(path As String)

    If Not File.Exists(path) Then
      Throw New FileNotFoundException(path)
    End If

    Me._profile = New Profile
    Me._profile.Load(path)

    Dim contextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)

    DirectCast(Me.Presenter, CopyModePresenter).CreateParameters()

    ' Set up number generators
    Me._numberWorker.Tasks.Clear()
    ' One task receives the profile's number generators as a whole, separate from the
    ' GenerateNumberTask added for each document read.
    Me._numberWorker.Tasks.Add(New GenerateSingleValueNumbersTask(Profile.Root.NumberGenerators))

    ' Set up validators
    Me._validateWorker.Tasks.Clear()
    ' The validation task is bound to the current presenter's document collection. It must be
    ' rebuilt whenever the presenter changes, as Reset also does.
    Me._validateWorker.Tasks.Add(New ValidateFileNamesTask(DirectCast(Me.Presenter, CopyModePresenter).Documents))

  End Sub

  ''' <summary>
  ''' Reruns number generation, file names and validation on documents already read; _stopAtWorker
  ''' ends the chain after validation. _workersToRun is not changed here, so progress uses the step
  ''' from the previous calculation.
  ''' </summary>
  Friend Sub BeginGeneratingNewNumbers()

    If IsWorking Then
      Throw New InvalidOperationException("Failed to generate new numbers: CopyMode is already working.")
    End If

    ' IsWorking was false, so any leftover worker is no longer running. Cancel and LastOrDefault
    ' drain it, and its subscription is dropped before the fields are rewired.
    If Me._currentWorker IsNot Nothing Then
      Me._currentWorker.Cancel()
      Me._currentWorker.LastOrDefault()
      If Me._currentWorkerSubscription IsNot Nothing Then
        Me._currentWorkerSubscription.Dispose()
      End If
    End If

    Me._currentWorker = Me._numberWorker
    Me._stopAtWorker = Me._validateWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf NotifyOnNext,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf NumberWorkerCompleted)
    Me._currentWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Regenerates file names and revalidates them for documents already read, then stops after
  ''' validation.
  ''' </summary>
  Friend Sub BeginUpdateFileNames()

    If IsWorking Then
      Throw New InvalidOperationException("Failed to generate new filenames: CopyMode is already working.")
    End If

    If Me._currentWorker IsNot Nothing Then
      Me._currentWorker.Cancel()
      Me._currentWorker.LastOrDefault()
      If Me._currentWorkerSubscription IsNot Nothing Then
        Me._currentWorkerSubscription.Dispose()
      End If
    End If

    Me._currentWorker = Me._fileNameWorker
    Me._stopAtWorker = Me._validateWorker

    ' Example: five documents give five file name tasks plus one validation task. That is six
    ' tasks, so each executed task adds about 16.7.
    Me._workersToRun = {Me._validateWorker, Me._fileNameWorker}
    CalculateProgressStep()

    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleFilenameFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf FileNameWorkerCompleted)
    Me._currentWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Clears the task lists of all stages, swaps in a new presenter and disposes all documents.
  ''' Validation is cleared and rebuilt last because its task captures the new presenter's document
  ''' collection.
  ''' </summary>
  Friend Sub Reset()

    Me._libraryComponentWorker.Tasks.Clear()
    Me._numberWorker.Tasks.Clear()
    Me._fileNameWorker.Tasks.Clear()
    Me._copyDocumentWorker.Tasks.Clear()
    Me._parameterWorker.Tasks.Clear()
    Me._updateReferencesWorker.Tasks.Clear()
    Me._deleteWorker.Tasks.Clear()
    ' With no root presenter, the first document read after Reset becomes the root.
    Me._rootDocumentPresenter = Nothing

    ' On the constructor's call no presenter exists yet, so DirectCast yields Nothing and the
    ' disposal below is skipped. The new presenter is installed before the old one is disposed.
    Dim oldPresenter = DirectCast(Me.Presenter, CopyModePresenter)
    Dim newPresenter = New CopyModePresenter(Me)
    newPresenter.CreateParameters()
    Me.Presenter = newPresenter
    If oldPresenter IsNot Nothing Then
      oldPresenter.Dispose()
    End If

    Documents.DisposeAll()

    Me._validateWorker.Tasks.Clear()
    Me._validateWorker.Tasks.Add(New ValidateFileNamesTask(DirectCast(Me.Presenter, CopyModePresenter).Documents))

  End Sub

  ''' <summary>
  ''' Starts the reader only. The progress step is computed in DocumentReaderCompleted, once the
  ''' per-document tasks exist. The chain then runs through library status, numbers and file names
  ''' and stops after validation, leaving the copy for ContinueCopying.
  ''' </summary>
  Friend Sub ReadDocument()

    If IsWorking Then
      Throw New InvalidOperationException("Failed to read document: CopyMode is already working.")
    End If

    Me._workersToRun = {Me._libraryComponentWorker, Me._numberWorker, Me._fileNameWorker, Me._validateWorker}

    Me._currentWorker = Me._documentReader
    Me._stopAtWorker = Me._validateWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleDocumentReaderFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf DocumentReaderCompleted)
    Me._currentWorker.Start(True)

    ' Progress is indeterminate while reading because the task count is not known until reading
    ' completes.
    With DirectCast(Me.Presenter, CopyModePresenter)
      .IsWorking = True
      .IsProgressIndeterminate = True
    End With

  End Sub

  ''' <summary>
  ''' Works like ReadDocument, but the chain runs on through copying, parameters and reference
  ''' updates without waiting for ContinueCopying.
  ''' </summary>
  Friend Sub ReadDocumentAndCopy()

    If IsWorking Then
      Throw New InvalidOperationException("Failed to read document: CopyMode is already working.")
    End If

    Me._workersToRun = {Me._libraryComponentWorker, Me._numberWorker, Me._fileNameWorker, Me._validateWorker, Me._copyDocumentWorker,
                        Me._parameterWorker, Me._updateReferencesWorker, Me._deleteWorker}

    Me._currentWorker = Me._documentReader
    ' No handler before UpdateReferencesWorkerCompleted reaches this stage as the finished one, so
    ' the run goes to the end unless a file name error moves the stop to validation.
    Me._stopAtWorker = Me._updateReferencesWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleDocumentReaderFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf DocumentReaderCompleted)
    Me._currentWorker.Start(True)

    With DirectCast(Me.Presenter, CopyModePresenter)
      .IsWorking = True
      .IsProgressIndeterminate = True
    End With

  End Sub

  ''' <summary>
  ''' Resumes after a read that stopped at validation. If the presenter has errors, a message box is
  ''' shown and nothing is started.
  ''' </summary>
  Friend Sub ContinueCopying()

    If IsWorking Then
      Throw New InvalidOperationException("Failed to copy document: CopyMode is already working.")
    ElseIf DirectCast(Me.Presenter, CopyModePresenter).HasErrors Then
      MessageBox.Show("The proposed new filename of one or more documents is invalid.",
                      "Error",
                      MessageBoxButton.OK,
                      MessageBoxImage.Error)
      Return
    End If

    DirectCast(Me.Presenter, CopyModePresenter).IsProgressIndeterminate = False


    ' Completion handler for the first stage. Replace skips copying and starts at the parameter
    ' stage, so it needs ParameterWorkerCompleted instead.
    Dim workerCompleted As Action = AddressOf CopyModelWorkerCompleted

    Select Case Me._operationToPerform

      Case CopyOperation.Copy, CopyOperation.CopyAndAdd, CopyOperation.CopyAndReplace

        ' Example: four documents and no earlier delete tasks give four copy, four parameter and
        ' four reference tasks. That is 12 tasks, so each executed task adds about 8.33.
        Me._workersToRun = {Me._copyDocumentWorker, Me._parameterWorker, Me._updateReferencesWorker, Me._deleteWorker}
        CalculateProgressStep()

        Me._currentWorker = Me._copyDocumentWorker
        Me._stopAtWorker = Me._updateReferencesWorker

      Case CopyOperation.Replace

        Me._workersToRun = {Me._parameterWorker, Me._updateReferencesWorker, Me._deleteWorker}
        CalculateProgressStep()

        Me._currentWorker = Me._parameterWorker
        ' ParameterWorkerCompleted compares this with the parameter stage. The validation value
        ' therefore lets the chain go on to reference updates.
        Me._stopAtWorker = Me._validateWorker
        workerCompleted = AddressOf ParameterWorkerCompleted

    End Select

    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleCopyDocumentFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         workerCompleted)
    Me._currentWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Called from NotifyOnCompleted after a cancellation, once _currentWorker has been cleared, so
  ''' the IsWorking check passes there.
  ''' </summary>
  Private Sub BeginDeletingCopiedFiles()

    If IsWorking Then
      Throw New InvalidOperationException("Failed to delete copied files: CopyMode is already working.")
    End If

    ' There is nothing to delete when no copy feed arrived before the cancellation.
    If Me._deleteWorker.Tasks.Count = 0 Then
      Return
    ElseIf Me._currentWorker Is Me._deleteWorker Then
      Return
    End If

    Me._currentWorker = Me._deleteWorker
    ' Its completion goes to NotifyOnCompleted. By then _isCancelled has been cleared, so that
    ' call finishes through the base class instead of deleting again.
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf NotifyOnNext,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf NotifyOnCompleted)

    Me._deleteWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Called only from Terminate. Handlers are not marshalled to the Dispatcher and only write trace
  ''' output. LastOrDefault blocks until the delete worker's sequence ends.
  ''' </summary>
  Private Sub DeleteCopiedFilesAndWait()

    If Me._deleteWorker.Tasks.Count = 0 Then
      Return
    End If

    ' The Using block disposes the trace subscription once the wait returns.
    Using Me._deleteWorker.Subscribe(Sub(f) Trace.WriteLine(f.Message),
                                      Sub(ex) Trace.WriteLine(ex.Message),
                                      Sub() Trace.WriteLine("Completed deleting files"))
      Me._deleteWorker.Start(True)
      Me._deleteWorker.LastOrDefault()
    End Using

  End Sub

#End Region

#Region "Cancelling and completing processes"

  ''' <summary>
  ''' Has no effect unless a stage is running. The completion handler then sees IsCancelled and ends
  ''' the chain, and NotifyOnCompleted starts deleting copied files.
  ''' </summary>
  Public Overrides Sub Cancel()

    If Me._currentWorker IsNot Nothing AndAlso Me._currentWorker.IsWorking Then
      Me._isCancelled = True
      Me._currentWorker.Cancel()
    End If

  End Sub

  Public Overrides ReadOnly Property IsCancelled As Boolean
    Get
      Return Me._isCancelled
    End Get
  End Property

  Public Overrides ReadOnly Property IsWorking As Boolean
    Get
      Return Me._currentWorker IsNot Nothing AndAlso Me._currentWorker.IsWorking
    End Get
  End Property

  ''' <summary>
  ''' Ignores feeds after termination or cancellation. Only TaskListWorkerFeed items in the Executed
  ''' state advance progress, by _progressStep each; other feeds only update the message.
  ''' </summary>
  Protected Overrides Sub NotifyOnNext(feed As IFeed)

    If IsTerminated Or IsCancelled Then
      Return
    End If

    With DirectCast(Me.Presenter, CopyModePresenter)
      Dim tlwFeed = TryCast(feed, TaskListWorkerFeed)
      If tlwFeed IsNot Nothing AndAlso tlwFeed.State = TaskState.Executed Then
        .IncrementProgress(Me._progressStep)
      End If

      .SetMessage(feed.Message)
    End With

    MyBase.NotifyOnNext(feed)

  End Sub

  ''' <summary>
  ''' Shared end of every chain. The subscription and current stage are cleared first so IsWorking
  ''' turns false, which BeginDeletingCopiedFiles needs.
  ''' </summary>
  Protected Overrides Sub NotifyOnCompleted()

    If Me._currentWorkerSubscription IsNot Nothing Then
      Me._currentWorkerSubscription.Dispose()
      Me._currentWorkerSubscription = Nothing
    End If
    Me._currentWorker = Nothing

    ' After a cancellation the base completion is not raised here. The delete stage is started
    ' instead, and its own completion comes back through this method.
    If Not IsTerminated AndAlso Me._isCancelled Then
      ' delete any copied documents
      BeginDeletingCopiedFiles()
    Else
      MyBase.NotifyOnCompleted()
    End If

    If Me.Presenter IsNot Nothing Then
      With DirectCast(Me.Presenter, CopyModePresenter)
        .ResetProgress()
        .IsWorking = False
        .IsProgressIndeterminate = False
        .SetMessage(Me._translationProvider.Translate("Modes.CopyMode.Messages.ProcessCompleted"))
      End With
    End If

    ' Cleared last, so the delete stage's feeds pass NotifyOnNext and its completion takes the
    ' base path.
    Me._isCancelled = False

  End Sub

  ''' <summary>
  ''' Ignored after termination or cancellation. Otherwise the subscription is dropped, which stops
  ''' further feeds from that stage, while _currentWorker stays set.
  ''' </summary>
  Protected Overrides Sub NotifyOnError(ex As Exception)

    If IsTerminated Or IsCancelled Then
      Return
    End If

    If Me.Presenter IsNot Nothing Then
      DirectCast(Me.Presenter, CopyModePresenter).SetMessage(ex.Message)
    End If

    If Me._currentWorkerSubscription IsNot Nothing Then
      Me._currentWorkerSubscription.Dispose()
      Me._currentWorkerSubscription = Nothing
    End If

    ' Dialogs are shown here only for AutoCAD and Console hosts. A UserFriendlyException or a
    ' subclass of it gets a plain message box; any other exception gets the exception dialog.
    ' Other host types show nothing here.
    Select Case Application.Host.HostType
      Case ApplicationHostType.AutoCAD, ApplicationHostType.Console
        If (GetType(UserFriendlyException).IsAssignableFrom(ex.GetType())) Then
          MessageBox.Show(ex.Message,
                          Me._translationProvider.Translate("Modes.CopyMode.Messages.ErrorMessageCaption"),
                          MessageBoxButton.OK,
                          MessageBoxImage.Error)
        Else
          Application.ShowExceptionDialog(ex, True)
        End If
    End Select

    MyBase.NotifyOnError(ex)

    ' The presenter is reset after the base handler, which ends the busy state without advancing
    ' to another stage.
    If Me.Presenter IsNot Nothing Then
      With DirectCast(Me.Presenter, CopyModePresenter)
        .ResetProgress()
        .IsWorking = False
        .IsProgressIndeterminate = False
        .SetMessage(Me._translationProvider.Translate("Modes.CopyMode.Messages.ErrorMessageCaption"))
      End With
    End If

  End Sub

#End Region

#Region "Reading documents"

  ''' <summary>
  ''' Each feed first updates progress and message through NotifyOnNext, then is dispatched by type.
  ''' Feeds of other types are ignored.
  ''' </summary>
  Private Sub HandleDocumentReaderFeed(feed As IFeed)

    NotifyOnNext(feed)

    If IsTerminated Or IsCancelled Then
      Return
    End If

    Dim docFeed = TryCast(feed, DocumentFeed)
    If docFeed Is Nothing Then
      Dim docRefFeed = TryCast(feed, DocumentReferenceFeed)
      If docRefFeed IsNot Nothing Then
        HandleDocumentReferenceFeed(docRefFeed)
      End If
    Else
      HandleDocumentFeed(docFeed)
    End If

  End Sub

  ''' <summary>
  ''' Looks the document up in the presenter collection. Only for an unseen document does it create
  ''' a presenter and enqueue one task in each per-document stage, so a document reported twice is
  ''' handled once. Validation and deletion get no per-document task here.
  ''' </summary>
  Private Sub HandleDocumentFeed(feed As DocumentFeed)

    Dim copyModePresenter = DirectCast(Presenter, CopyModePresenter)

    Dim documentPresenter = DirectCast(copyModePresenter.Documents.Item(feed.Document), DocumentPresenter)

    If documentPresenter Is Nothing Then

      documentPresenter = New DocumentPresenter(feed.Document)
      copyModePresenter.Documents.Add(documentPresenter)

      ' The first document presenter created becomes the root handed to later file name and
      ' parameter tasks.
      If Me._rootDocumentPresenter Is Nothing Then
        Me._rootDocumentPresenter = documentPresenter
      End If

      ' Insert task lists for the document in the approproate workers
      Me._libraryComponentWorker.Tasks.Add(New LibraryDocumentTask(documentPresenter))
      ' The null-conditional passes Nothing for the generators when the profile has no Root.
      Me._numberWorker.Tasks.Add(New GenerateNumberTask(documentPresenter, Profile.Root?.NumberGenerators))
      Me._fileNameWorker.Tasks.Add(New FileNameTask(documentPresenter, Me._rootDocumentPresenter, Me._profile, Me))
      Me._copyDocumentWorker.Tasks.Add(New CopyDocumentTask(documentPresenter))
      Me._parameterWorker.Tasks.Add(New CommitParametersTask(documentPresenter, Me._rootDocumentPresenter))
      Me._updateReferencesWorker.Tasks.Add(New UpdateReferencesTask(documentPresenter))

    End If

  End Sub

  ''' <summary>
  ''' Both documents must already have presenters from earlier DocumentFeed items. Non-missing
  ''' references link the two presenters in both directions.
  ''' </summary>
  Private Sub HandleDocumentReferenceFeed(feed As DocumentReferenceFeed)

    Dim copyModePresenter = DirectCast(Me.Presenter, CopyModePresenter)

    Dim parentDocumentPresenter = DirectCast(copyModePresenter.Documents.Item(feed.ParentDocument), DocumentPresenter)
    Dim childDocumentPresenter = DirectCast(copyModePresenter.Documents.Item(feed.ChildDocument), DocumentPresenter)

    ' Create a missing reference
    If feed.ReferenceType = DocumentReferenceType.Missing Then

      Dim missingReference As IDocumentReferencePresenter
      missingReference = New ObveVik.CopyModeAutomation.DocumentReferencePresenter(feed.MissingReferencePath, DocumentReferenceType.Missing)
      parentDocumentPresenter.ReferencedDocuments.Add(missingReference)

    Else

      ' Rember the parent document
      If parentDocumentPresenter.Document.Type = Interfaces.Cad.DocumentType.DrawingSheet Then
        ' For a drawing sheet the roles are reversed: the document it references becomes its
        ' parent presenter. In both branches only the first parent found is kept.
        If parentDocumentPresenter.ParentPresenter Is Nothing Then
          parentDocumentPresenter.ParentPresenter = childDocumentPresenter
        End If
      Else
        If childDocumentPresenter.ParentPresenter Is Nothing Then
          childDocumentPresenter.ParentPresenter = parentDocumentPresenter
        End If
      End If

      ' The Contains checks keep a pair reported by several feeds from being linked more than
      ' once.
      If Not parentDocumentPresenter.ReferencedDocuments.Contains(childDocumentPresenter, feed.ReferenceType) Then

        ' Add the child as a reference of the parent document
        Dim childReference = New ObveVik.CopyModeAutomation.DocumentReferencePresenter(childDocumentPresenter, DocumentReferenceType.Child)
        parentDocumentPresenter.ReferencedDocuments.Add(childReference)
      End If

      If Not childDocumentPresenter.ReferencedDocuments.Contains(parentDocumentPresenter, feed.ReferenceType) Then

        ' Add the parent as a reference of the child document
        Dim parentReference = New ObveVik.CopyModeAutomation.DocumentReferencePresenter(parentDocumentPresenter, DocumentReferenceType.Parent)
        childDocumentPresenter.ReferencedDocuments.Add(parentReference)

      End If

    End If

  End Sub

  ''' <summary>
  ''' Reading is done, so the per-document tasks exist and the progress step can be computed. The
  ''' chain then moves to the library status stage with determinate progress.
  ''' </summary>
  Private Sub DocumentReaderCompleted()

    Me._currentWorkerSubscription.Dispose()
    Me._currentWorkerSubscription = Nothing

    ' No shown entry point sets _stopAtWorker to the reader, so only termination or cancellation
    ' ends the chain here.
    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()
      Return
    End If

    CalculateProgressStep()

    Me._currentWorker = Me._libraryComponentWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleLibraryDocumentFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf LibraryComponentWorkerCompleted)
    Me._currentWorker.Start(True)

    With DirectCast(Me.Presenter, CopyModePresenter)
      .IsWorking = True
      .IsProgressIndeterminate = False
    End With

  End Sub

#End Region

  ''' <summary>
  ''' Copies the reported library status onto its document presenter. Other feeds only update
  ''' progress and message.
  ''' </summary>
  Private Sub HandleLibraryDocumentFeed(feed As IFeed)

    NotifyOnNext(feed)

    If IsTerminated Or IsCancelled Then
      Return
    End If

    Dim libraryFeed As LibraryComponentFeed = TryCast(feed, LibraryComponentFeed)
    If libraryFeed Is Nothing Then
      Return

    Else

      With libraryFeed
        .DocumentPresenter.IsLibraryComponent = .Value
        .DocumentPresenter.CopyWithOriginalFileName = Me._copyLibraryComponents
      End With

    End If

  End Sub

  Private Sub LibraryComponentWorkerCompleted()

    Me._currentWorkerSubscription.Dispose()

    ' CheckChildren(True) runs on the root once all library statuses are known. It runs before the
    ' stop check, so it also happens on a cancelled run unless the mode was terminated.
    If Not IsTerminated AndAlso Me._rootDocumentPresenter IsNot Nothing Then
      Me._rootDocumentPresenter.CheckChildren(True)
    End If
    Me._currentWorkerSubscription = Nothing

    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()
      Return
    End If

    ' Go on to the next worker
    Me._currentWorker = Me._numberWorker
    ' The number stage reports through NotifyOnNext only; no results are read from its feeds here.
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf NotifyOnNext,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf NumberWorkerCompleted)
    Me._currentWorker.Start(True)
    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Moves from numbers to file names unless the run ends. BeginGeneratingNewNumbers enters the
  ''' chain at this handler.
  ''' </summary>
  Private Sub NumberWorkerCompleted()

    Me._currentWorkerSubscription.Dispose()
    Me._currentWorkerSubscription = Nothing

    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()
      Return
    End If

    Me._currentWorker = Me._fileNameWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleFilenameFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf FileNameWorkerCompleted)
    Me._currentWorker.Start(True)
    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Applies each proposed name to its document presenter. Errors are cleared first, so messages
  ''' from an earlier name are gone before validation runs again.
  ''' </summary>
  Private Sub HandleFilenameFeed(feed As IFeed)

    NotifyOnNext(feed)

    If IsTerminated Or IsCancelled Then
      Return
    End If

    Dim fileNameFeed As FilenameFeed = TryCast(feed, FilenameFeed)
    If fileNameFeed Is Nothing Then
      Return

    Else

      With fileNameFeed
        Trace.WriteLine(String.Format("Updating filename of {0} to {1}{2}", Path.GetFileName(.DocumentPresenter.Document.FullPath), .NewDirectoryName, .NewFileName))
        .DocumentPresenter.ClearErrors()
        .DocumentPresenter.NewFileName = .NewFileName
        .DocumentPresenter.NewDirectoryName = .NewDirectoryName
      End With

    End If

  End Sub

  ''' <summary>
  ''' The next stage is always validation. Read runs and the rename and renumber entry points all
  ''' reach ValidationCompleted through here.
  ''' </summary>
  Private Sub FileNameWorkerCompleted()

    Me._currentWorkerSubscription.Dispose()
    Me._currentWorkerSubscription = Nothing


    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()
      Return
    End If

    Me._currentWorker = Me._validateWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleValidateFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf ValidationCompleted)
    Me._currentWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True


  End Sub

  ''' <summary>
  ''' A file name error is attached to its document and moves _stopAtWorker to validation, so
  ''' ValidationCompleted ends the run instead of copying.
  ''' </summary>
  Private Sub HandleValidateFeed(feed As IFeed)

    NotifyOnNext(feed)

    If IsTerminated Or IsCancelled Then
      Return
    End If

    Dim fileNameErrorFeed = TryCast(feed, FileNameErrorFeed)
    If fileNameErrorFeed IsNot Nothing Then
      fileNameErrorFeed.DocumentPresenter.AddError(fileNameErrorFeed.Message)
      Me._stopAtWorker = Me._validateWorker
    End If

  End Sub

  ''' <summary>
  ''' The stop check comes first, so a run that stops at validation ends normally even with errors.
  ''' The error branch is reached only when no error feed arrived in this run, validation was not
  ''' the stop stage, and the presenter still reports errors.
  ''' </summary>
  Private Sub ValidationCompleted()

    Me._currentWorkerSubscription.Dispose()
    Me._currentWorkerSubscription = Nothing

    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()

    ElseIf DirectCast(Me.Presenter, CopyModePresenter).HasErrors Then
      ' Raised as a UserFriendlyException, so AutoCAD and Console hosts show a plain message box
      ' instead of the exception dialog.
      NotifyOnError(New UserFriendlyException(Me._translationProvider.Translate("Modes.CopyMode.Messages.FileNamesContainErrorsMessage")))

    Else
      Me._currentWorker = Me._copyDocumentWorker
      Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleCopyDocumentFeed,
                                                                                           AddressOf NotifyOnError,
                                                                                           AddressOf CopyModelWorkerCompleted)
      Me._currentWorker.Start(True)

      DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True
    End If

  End Sub

  ''' <summary>
  ''' There is no termination or cancellation check here. Every copy feed marks its document as
  ''' copying and registers a delete task, so files copied before a cancellation can still be
  ''' removed.
  ''' </summary>
  Private Sub HandleCopyDocumentFeed(feed As IFeed)

    NotifyOnNext(feed)

    Dim copyFeed As CopyDocumentFeed = TryCast(feed, CopyDocumentFeed)
    If copyFeed IsNot Nothing Then
      With copyFeed
        .DocumentPresenter.IsCopying = True
        Me._deleteWorker.Tasks.Add(New DeleteCopiedFileTask(.DocumentPresenter))
      End With
    End If

  End Sub

  ''' <summary>
  ''' Moves from copying to parameters unless the run ends.
  ''' </summary>
  Private Sub CopyModelWorkerCompleted()

    Me._currentWorkerSubscription.Dispose()
    Me._currentWorkerSubscription = Nothing

    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()
      Return
    End If

    Me._currentWorker = Me._parameterWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf NotifyOnNext,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf ParameterWorkerCompleted)
    Me._currentWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' Moves to reference updates unless the run ends. The Replace path enters here directly from
  ''' ContinueCopying.
  ''' </summary>
  Private Sub ParameterWorkerCompleted()

    Me._currentWorkerSubscription.Dispose()
    Me._currentWorkerSubscription = Nothing

    If IsTerminated Or IsCancelled OrElse Me._stopAtWorker Is Me._currentWorker Then
      NotifyOnCompleted()
      Return
    End If
    Me._currentWorker = Me._updateReferencesWorker
    Me._currentWorkerSubscription = Me._currentWorker.ObserveOn(Me.Dispatcher).Subscribe(AddressOf HandleUpdateReferencesFeed,
                                                                                         AddressOf NotifyOnError,
                                                                                         AddressOf UpdateReferencesWorkerCompleted)
    Me._currentWorker.Start(True)

    DirectCast(Me.Presenter, CopyModePresenter).IsWorking = True

  End Sub

  ''' <summary>
  ''' A document counts as copied only when its reference update feed reports completion. That
  ''' clears the copying flag set by HandleCopyDocumentFeed.
  ''' </summary>
  Private Sub HandleUpdateReferencesFeed(feed As IFeed)

    NotifyOnNext(feed)

    Dim updateReferenceFeed = TryCast(feed, UpdateReferencesFeed)

    If IsTerminated Or IsCancelled Then
      Return
    ElseIf updateReferenceFeed Is Nothing Then
      Return
    ElseIf updateReferenceFeed.IsCompleted Then

      With updateReferenceFeed
        .DocumentPresenter.IsCopying = False
        .DocumentPresenter.IsCopied = True
      End With

    End If

  End Sub

  ''' <summary>
  ''' Final stage of a copy run. It checks neither _stopAtWorker nor cancellation. NotifyOnCompleted
  ''' disposes the subscription, and a cancelled run still goes to the delete stage from there.
  ''' </summary>
  Private Sub UpdateReferencesWorkerCompleted()

    If Not IsTerminated AndAlso Me._openCopiedDocument Then
      ' Opening needs a CAD context. Without one, only an error feed is reported and the run still
      ' completes.
      Dim context = Me._rootDocumentPresenter.Document.Context.ContextService.GetContext(DocumentContextType.Cad)
      If context Is Nothing Then
        NotifyOnNext(New FeedBase("Failed to open copied document: cad session is not open or cannot be accessed.", Me.GetType().Name, TraceLevel.Error))
      Else
        Me._rootDocumentPresenter.Document.Open()
        Me._rootDocumentPresenter.Document.Rebuild(False)
      End If
    End If

    ' The summary is sent before NotifyOnCompleted, while the workers still hold this run's tasks.
    SendTaskListFeed()

    NotifyOnCompleted()

  End Sub

  ''' <summary>
  ''' Builds one Workers element from the XML of the reader and seven of the task list stages,
  ''' without the validation stage. It is published as a TaskListFeed through NotifyOnNext.
  ''' </summary>
  Private Sub SendTaskListFeed()

    Dim workersElement = New XElement("Workers")
    workersElement.Add(Me._documentReader.ToXml())
    workersElement.Add(Me._libraryComponentWorker.ToXml())
    workersElement.Add(Me._numberWorker.ToXml)
    workersElement.Add(Me._fileNameWorker.ToXml)
    workersElement.Add(Me._copyDocumentWorker.ToXml)
    workersElement.Add(Me._parameterWorker.ToXml)
    workersElement.Add(Me._updateReferencesWorker.ToXml)
    workersElement.Add(Me._deleteWorker.ToXml)

    NotifyOnNext(New TaskListFeed("Workers", "CopyModeSequencer", workersElement))

  End Sub

End Class
