' Reads the structure of a CAD document for export and reports progress to a presenter. On
' activation the mode may load an export profile named in the settings, then starts reading the
' document. A `DocumentReader` fills a `DocumentDictionary` that it shares with the mode.
' `ExportModePresenter` subscribes to the mode's feeds and shows the latest feed message as its
' `Message` property. Cancel, IsCancelled and IsWorking all forward to the current worker, and
' Terminate cancels, disposes the reader, detaches the presenter and then disposes the documents,
' in that order.
Imports System.IO
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.ExportModeAutomation
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces
Imports SolbeLia.NumberGenerator
Imports SolbeLia.Library.Xml


<Mode("Export")>
Partial Public Class ExportMode
    Inherits Mode


#Region "State"
    ''' <summary>
    ''' Cancel, IsCancelled and IsWorking all act on this worker; while it is Nothing they do
    ''' nothing or return False.
    ''' </summary>
    Private _currentWorker As IWorker(Of IFeed)
    ''' <summary>
    ''' If this is the same instance as `_currentWorker` when the reader completes, the mode
    ''' completes without sending the task list feed.
    ''' </summary>
    Private _stopAtWorker As IWorker(Of IFeed)
    ''' <summary>
    ''' DocumentReaderCompleted disposes and clears this, so it must be set before that handler
    ''' runs.
    ''' </summary>
    Private _currentWorkerSubscription As IDisposable
    Private _documentReader As DocumentReader
    Private _exporter As TaskListWorker
    ''' <summary>
    ''' The reader receives this same instance, so every document it reads shows up through
    ''' `Documents`. Reset and Terminate dispose what it holds.
    ''' </summary>
    Private _documents As DocumentDictionary = New DocumentDictionary
    Private _profile As New Profile
    Private _copyLibraryComponents As Boolean
    Private _numberGenerators As NumberGeneratorDictionary

#End Region

#Region "Constructors"
    Public Sub New(application As IApplication)
        MyBase.New(application)
        Dim presenter As New ExportModePresenter(Me)
        Me.Presenter = presenter
        ' The reader writes straight into the mode's dictionary instead of keeping its own.
        _documentReader = New DocumentReader(_documents)
        _exporter = New TaskListWorker("Exporter")
    End Sub


#End Region

#Region "Properties"


    Public ReadOnly Property Documents As DocumentDictionary
        Get
            Return _documents
        End Get
    End Property

    Public ReadOnly Property Profile As Profile
        Get
            Return _profile
        End Get
    End Property

    ''' <summary>
    ''' Stored on the reader, not on the mode. An empty or null path makes the reader fall back to
    ''' the active document of the CAD session.
    ''' </summary>
    Public Property RootDocumentPath As String
        Get
            Return _documentReader.RootDocumentPath
        End Get
        Set(ByVal value As String)
            _documentReader.RootDocumentPath = value
        End Set
    End Property


#End Region

#Region "Methods"

    Public Overloads Overrides Sub Activate()
        MyBase.Activate()
    End Sub

    Public Overloads Overrides Sub Activate(parameters As Object())
        MyBase.Activate(parameters)

        ' A profile is loaded only when the settings are a SettingResource and the path is not
        ' empty and names an existing file. Otherwise the default empty Profile stays in place.
        Dim settingResource = TryCast(Me.Application.Settings, SettingResource)
        If settingResource IsNot Nothing Then
            ' Reads the "ActiveExportProfile" value from the "Copy" section of the application
            ' settings.
            Dim path As String = settingResource.Sections("Copy").Settings("ActiveExportProfile").Value
            If Not String.IsNullOrEmpty(path) AndAlso File.Exists(path) Then
                LoadProfile(path)
            End If


        End If

        ' The document is read whether or not a profile was loaded.
        ReadDocument()
    End Sub

    Public Overrides Sub Terminate()
        If _currentWorker IsNot Nothing AndAlso _currentWorker.IsWorking Then
            _currentWorker.Cancel()
            ' Drains the worker to its last element after cancelling, so termination continues
            ' only once the worker has stopped producing.
            _currentWorker.LastOrDefault()
            _currentWorker = Nothing
        End If

        _documentReader.Dispose()


        Dim presenter = Me.Presenter
        ' The property is cleared before disposal, so the presenter can no longer be reached
        ' through the mode while it is being torn down.
        Me.Presenter = Nothing
        presenter.Dispose()
        _documents.Dispose()
        MyBase.Terminate()
    End Sub

    ''' <summary>
    ''' Throws `FileNotFoundException` for a missing path. A fresh Profile replaces the old one
    ''' before loading, so no values from the previous profile carry over.
    ''' </summary>
    Friend Sub LoadProfile(path As String)
        If Not File.Exists(path) Then
            Throw New System.IO.FileNotFoundException(path)
        End If
        _profile = New Profile
        _profile.Load(path)
        Dim documentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)()
        TryCast(Me.Presenter, CopyModePresenter)?.CreateParameters()
    End Sub

    Friend Sub DocumentParametersChangedHandler(e As System.Reactive.EventPattern(Of System.EventArgs))
    End Sub

    ''' <summary>
    ''' The new presenter subscribes before the old one is disposed. The old documents are disposed
    ''' and the dictionary, which the reader shares, is emptied.
    ''' </summary>
    Friend Sub Reset()
        ' DirectCast requires the current presenter to be an `ExportModePresenter`.
        Dim oldPresenter = DirectCast(Me.Presenter, ExportModePresenter)
        Dim presenter As New ExportModePresenter(Me)
        Me.Presenter = presenter
        oldPresenter.Dispose()
        _documents.DisposeAll()
    End Sub

    Private Sub DocumentReaderCompleted()
        _currentWorkerSubscription.Dispose()
        _currentWorkerSubscription = Nothing

        ' This is a reference comparison: completion skips the task list only when the stop worker
        ' is the very same object.
        If _stopAtWorker Is _currentWorker Then
            Me.NotifyOnCompleted()
            Return
        End If

        ExportCompleted()
    End Sub


    Private Sub HandleDocumentReferenceFeed(feed As IFeed)
        MyBase.NotifyOnNext(feed)
        Dim documentFeed As DocumentReferenceFeed = TryCast(feed, DocumentReferenceFeed)
        If documentFeed Is Nothing Then Return

    End Sub

    Private Sub ExportCompleted()
        ' The task list is pushed before OnCompleted, so observers receive it while still
        ' subscribed.
        Me.SendTaskListFeed()
        Me.NotifyOnCompleted()
    End Sub

    Private Sub SendTaskListFeed()
        ' Wraps the reader's XML in a "Workers" element, which becomes the payload of the task
        ' list feed.
        Dim element = New XElement("Workers")
        element.Add(_documentReader.ToXml())
        Me.NotifyOnNext(New TaskListFeed("Workers", "CopyModeSequencer", element))
    End Sub
    ''' <summary>
    ''' Cancels work.
    ''' </summary>
    Public Overrides Sub Cancel()
        ' Has no effect when no worker is set or when the worker has already stopped.
        If _currentWorker IsNot Nothing AndAlso _currentWorker.IsWorking Then _currentWorker.Cancel()
    End Sub

    ''' <summary>
    ''' Gets a value indicating whether the work is cancelled.
    ''' </summary>
    Public Overrides ReadOnly Property IsCancelled() As Boolean
        Get
            Return _currentWorker IsNot Nothing AndAlso _currentWorker.IsCanceled
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether work is in progress.
    ''' </summary>
    Public Overrides ReadOnly Property IsWorking() As Boolean
        Get
            Return _currentWorker IsNot Nothing AndAlso _currentWorker.IsWorking
        End Get
    End Property
#End Region


End Class

''' <summary>
''' Bindable view state for `ExportMode`: it listens to the mode's feeds and exposes the current
''' message and a cancel command.
''' </summary>
Public Class ExportModePresenter
  Inherits PresenterBase
  Implements IObserver(Of IFeed)

#Region "State"
  Private _subscription As IDisposable
  Private _mode As ExportMode
  Private _cancelCommand As CancelCommand
  Private _message As String
#End Region


#Region "Construction and Destruction"
  Friend Sub New(mode As ExportMode)
    _mode = mode
    ' Subscribes as soon as it is created. The subscription is released when the mode signals
    ' completion or an error.
    _subscription = _mode.Subscribe(Me)
    _cancelCommand = New CancelCommand(_mode)
  End Sub

#End Region

#Region "Properties"
  Public ReadOnly Property Mode() As ExportMode
    Get
      Return _mode
    End Get
  End Property

  Public ReadOnly Property CancelCommand() As CancelCommand
    Get
      Return _cancelCommand
    End Get
  End Property

  Public ReadOnly Property Message() As String
    Get
      Return _message
    End Get
  End Property
#End Region

#Region "Event Handlers"

  Friend Sub SetMessage(value As String)
    ' VB string `<>` treats Nothing and "" as equal, so a change between them raises no
    ' PropertyChanged; only a real text change notifies.
    If _message <> value Then
      _message = value
      Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Message"))
    End If
  End Sub

#End Region

#Region "IObserver(Of IFeed)"

  Private Sub IObserver_OnCompleted() Implements System.IObserver(Of IFeed).OnCompleted
    ' Drops the subscription once the mode finishes, so no further messages arrive.
    _subscription.Dispose()
    _subscription = Nothing
  End Sub

  Private Sub IObserver_OnError(ByVal [error] As Exception) Implements System.IObserver(Of IFeed).OnError
    _subscription.Dispose()
    _subscription = Nothing
  End Sub

  Private Sub IObserver_OnNext(ByVal value As IFeed) Implements System.IObserver(Of IFeed).OnNext
    ' Each feed's message replaces the one shown, so only the latest progress text is kept.
    SetMessage(value.Message)
  End Sub

#End Region

End Class
