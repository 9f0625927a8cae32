' Presents the copy mode to a user interface. It exposes the mode's operation and target
' directory, the document list, the current selection, a set of document parameters, and commands
' built from either the mode or the selection collection. Selection changes are throttled through
' Reactive Extensions, then refresh which commands are available and recompute each parameter's
' shared value across the selected documents. Parameter edits are written back to documents and
' start a file name update unless the mode is busy. Friend methods set progress and message and
' raise change notifications, and Dispose releases the subscriptions and disposes the parameters
' and documents the presenter holds.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Settings
Imports System.ComponentModel
Imports SolbeLia.Library.Application
Imports System.Reactive.Linq

Public Class CopyModePresenter
    Inherits PresenterBase
    Implements ICopyModePresenter
    ''' <summary>
    ''' Quiet period for selection changes: a burst of CollectionChanged events, such as ten
    ''' documents added one after another, leads to a single recompute 200 ms after the last one.
    ''' </summary>
    Private ReadOnly _selectionThrottle As TimeSpan = New TimeSpan(0, 0, 0, 0, 200)
    Private ReadOnly _parameterThrottle As TimeSpan = New TimeSpan(0, 0, 0, 0, 500)

    ''' <summary>
    ''' The open commands act on the selected documents, the browse command picks the target
    ''' directory. The mode is the presenter's service container.
    ''' </summary>
    Friend Sub New(mode As CopyMode)
        MyBase.New(mode)
        _mode = mode
        _documents = New DocumentPresenterCollection
        _selectedDocuments = New DocumentPresenterCollection
        _documentParameters = New DocumentParameterPresenterCollection
        _documentParameterSubscriptions = New List(Of IDisposable)
        _reloadCommand = New ReloadCommand(Me)
        _showTasksCommand = New ShowTasksCommand(mode)
        _copyCommand = New CopyCommand(mode)
        _cancelCommand = New CancelCommand(mode)
        ' The check-children command and both open commands receive the same selection collection
        ' instance that the presenter itself fills, not a separate list.
        _checkChildrenCommand = New CheckChildrenCommand(_selectedDocuments)
        _browseForTargetDirectoryCommand = New BrowseForDirectoryCommand(mode, "Modes.CopyMode.BrowseForTargetDirectoryCommand")
        ' Starts the browse command from the mode's current target directory so the two agree
        ' before any browsing happens.
        _browseForTargetDirectoryCommand.SelectedDirectoryName = mode.TargetDirectoryName
        _generateNumbersCommand = New GenerateNewNumbersCommand(mode)
        _openCopiedDocumentCommand = New OpenDocumentCommand(_selectedDocuments, False)
        _openOriginalDocumentCommand = New OpenDocumentCommand(_selectedDocuments, True)
        ' Must run after the open commands are created, because it sets their CanExecute; with the
        ' empty initial selection both start disabled.
        UpdateCommandState()
        ' Subscribes last, after the selection collection, parameters and commands that the
        ' handler touches all exist.
        AttachSelectionEventHandler()
    End Sub

    Private _progress As Double
    Public ReadOnly Property Progress As Double Implements ICopyModePresenter.Progress
        Get
            Return _progress
        End Get
    End Property

    Private _isProgressIndeterminate As Boolean
    Public Property IsProgressIndeterminate() As Boolean
        Get
            Return _isProgressIndeterminate
        End Get
        Set(value As Boolean)
            ' Comparing first keeps bindings from receiving a notification when the same value is
            ' assigned again; the other setters follow the same pattern.
            If _isProgressIndeterminate <> value Then
                _isProgressIndeterminate = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsProgressIndeterminate"))
            End If
        End Set
    End Property

    Private _message As String
    Public ReadOnly Property Message As String Implements ICopyModePresenter.Message
        Get
            Return _message
        End Get
    End Property

    Private _isWorking As Boolean
    Public Property IsWorking As Boolean
        Get
            Return _isWorking
        End Get
        Set(value As Boolean)
            If _isWorking <> value Then
                _isWorking = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsWorking"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Computed on every read by scanning the documents and stopping at the first with errors; an
    ''' empty list gives False. No change notification is raised for it here.
    ''' </summary>
    Public ReadOnly Property HasErrors As Boolean
        Get
            For Each document In _documents
                If document.HasErrors Then Return True
            Next
            Return False
        End Get
    End Property

    Private _mode As CopyMode
    Public ReadOnly Property Mode As CopyMode
        Get
            Return _mode
        End Get
    End Property

    ''' <summary>
    ''' The value lives on the mode, not the presenter, so a change made directly on the mode raises
    ''' no notification from this property.
    ''' </summary>
    Public Property OperationToPerform As CopyOperation Implements ICopyModePresenter.OperationToPerform
        Get
            Return Mode.OperationToPerform
        End Get
        Set(value As CopyOperation)
            If Mode.OperationToPerform <> value Then
                Mode.OperationToPerform = value
                OnPropertyChanged(New PropertyChangedEventArgs("OperationToPerform"))
            End If
        End Set
    End Property

    Public Property TargetDirectoryName As String Implements ICopyModePresenter.TargetDirectoryName
        Get
            Return Mode.TargetDirectoryName
        End Get
        Set(value As String)
            ' VB string comparison treats Nothing and an empty string as equal, so switching
            ' between the two neither updates the mode nor raises a notification.
            If Mode.TargetDirectoryName <> value Then
                Mode.TargetDirectoryName = value
                OnPropertyChanged(New PropertyChangedEventArgs("TargetDirectoryName"))
            End If
        End Set
    End Property

    Private _documents As DocumentPresenterCollection
    Public ReadOnly Property Documents As DocumentPresenterCollection Implements ICopyModePresenter.Documents
        Get
            Return _documents
        End Get
    End Property

    ''' <summary>
    ''' Holds subscriptions to parameter value changes so Dispose can release them together with the
    ''' parameters.
    ''' </summary>
    Private _documentParameterSubscriptions As List(Of IDisposable)
    Private _documentParameters As DocumentParameterPresenterCollection
    Public ReadOnly Property DocumentParameters As DocumentParameterPresenterCollection Implements ICopyModePresenter.DocumentParameters
        Get
            Return _documentParameters
        End Get
    End Property

    Private _selectionSubscription As IDisposable
    Private _selectedDocuments As DocumentPresenterCollection
    Public ReadOnly Property SelectedDocuments As DocumentPresenterCollection Implements ICopyModePresenter.SelectedDocuments
        Get
            Return _selectedDocuments
        End Get
    End Property

    Private _reloadCommand As ICommandPresenter
    Public ReadOnly Property ReloadCommand As ICommandPresenter
        Get
            Return _reloadCommand
        End Get
    End Property

    Private _showTasksCommand As ShowTasksCommand
    Public ReadOnly Property ShowTasksCommand As ICommandPresenter Implements ICopyModePresenter.ShowTasksCommand
        Get
            Return _showTasksCommand
        End Get
    End Property

    Private _copyCommand As CopyCommand
    Public ReadOnly Property CopyCommand As CopyCommand
        Get
            Return _copyCommand
        End Get
    End Property

    Private _cancelCommand As CancelCommand
    Public ReadOnly Property CancelCommand As CancelCommand
        Get
            Return _cancelCommand
        End Get
    End Property

    Private _checkChildrenCommand As CheckChildrenCommand
    Public ReadOnly Property CheckChildrenCommand As ICommandPresenter Implements ICopyModePresenter.CheckChildrenCommand
        Get
            Return _checkChildrenCommand
        End Get
    End Property

    Private WithEvents _browseForTargetDirectoryCommand As BrowseForDirectoryCommand
    Public ReadOnly Property BrowseForTargetDirectoryCommand As ICommandPresenter
        Get
            Return _browseForTargetDirectoryCommand
        End Get
    End Property

    ''' <summary>
    ''' A folder picked in the dialog becomes the target directory; a cancelled dialog changes
    ''' nothing.
    ''' </summary>
    Private Sub _browseForTargetDirectoryCommand_Executed(sender As Object, e As EventArgs) Handles _browseForTargetDirectoryCommand.Executed
        Dim result = TryCast(e, BrowseForDirectoryCommandExecutedEventArgs)
        ' TryCast yields Nothing for any other event args type, and those are ignored just like a
        ' result other than OK.
        If result IsNot Nothing AndAlso result.Result = System.Windows.Forms.DialogResult.OK Then
            ' Assigning through the property rather than the mode updates the mode and raises the
            ' TargetDirectoryName notification in one step.
            TargetDirectoryName = _browseForTargetDirectoryCommand.SelectedDirectoryName
        End If
    End Sub

    Private _generateNumbersCommand As GenerateNewNumbersCommand
    Public ReadOnly Property GenerateNewNumbersCommand As ICommandPresenter Implements ICopyModePresenter.GenerateNewNumbersCommand
        Get
            Return _generateNumbersCommand
        End Get
    End Property

    Private _openCopiedDocumentCommand As OpenDocumentCommand
    Public ReadOnly Property OpenCopiedDocumentCommand As ICommandPresenter Implements ICopyModePresenter.OpenCopiedDocumentCommand
        Get
            Return _openCopiedDocumentCommand
        End Get
    End Property

    Private _openOriginalDocumentCommand As OpenDocumentCommand
    Public ReadOnly Property OpenOriginalDocumentCommand As ICommandPresenter Implements ICopyModePresenter.OpenOriginalDocumentCommand
        Get
            Return _openOriginalDocumentCommand
        End Get
    End Property

    ''' <summary>
    ''' Both open commands are enabled exactly when at least one document is selected.
    ''' </summary>
    Private Sub UpdateCommandState()
        If _selectedDocuments.Count > 0 Then
            _openCopiedDocumentCommand.CanExecute = True
            _openOriginalDocumentCommand.CanExecute = True
        Else
            _openCopiedDocumentCommand.CanExecute = False
            _openOriginalDocumentCommand.CanExecute = False
        End If
    End Sub

    ''' <summary>
    ''' Notifies even when progress is already zero, so bindings always redraw after a reset.
    ''' </summary>
    Friend Sub ResetProgress()
        _progress = 0.0
        OnPropertyChanged(New PropertyChangedEventArgs("Progress"))
    End Sub

    ''' <summary>
    ''' Adds to the running total without any bound: after a reset, four increments of 0.25 reach
    ''' 1.0, and further increments keep growing past it.
    ''' </summary>
    Friend Sub IncrementProgress(increment As Double)
        _progress = _progress + increment
        OnPropertyChanged(New PropertyChangedEventArgs("Progress"))
    End Sub

    Friend Sub SetMessage(value As String)
        If _message <> value Then
            _message = value
            OnPropertyChanged(New PropertyChangedEventArgs("Message"))
        End If
    End Sub

    ''' <summary>
    ''' FromEventPattern attaches to CollectionChanged by name through reflection. Throttle forwards
    ''' only the last event after 200 ms of quiet and delivers it on a scheduler thread, not
    ''' necessarily the one that changed the selection.
    ''' </summary>
    Private Sub AttachSelectionEventHandler()
        Dim selectionChangedEvent As IObservable(Of System.Reactive.EventPattern(Of Specialized.NotifyCollectionChangedEventArgs))
        selectionChangedEvent = Observable.FromEventPattern(Of Specialized.NotifyCollectionChangedEventArgs)(_selectedDocuments, "CollectionChanged")
        _selectionSubscription = selectionChangedEvent.Throttle(_selectionThrottle).Subscribe(AddressOf SelectionsChanged)
    End Sub

    Friend Sub CreateParameters()
        ' Returns at once if parameters already exist, so repeated calls do not build them twice.
        If _documentParameters.Count > 0 Then Return
        Dim contextService As IDocumentContextService
        contextService = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)
    End Sub

    ''' <summary>
    ''' Writes one edited parameter back to documents. Project-specific values go to the first
    ''' document of the full list only; other values go to each selected document, and documents
    ''' that lack the parameter path throw KeyNotFoundException and are skipped.
    ''' </summary>
    Private Sub OnDocumentParameterValueChanged(e As System.Reactive.EventPattern(Of EventArgs))
        ' The sender arrives as Object and is converted implicitly, so a sender of another type
        ' fails here with an invalid cast.
        Dim parameterPresenter As DocumentParameterPresenter = e.Sender
        If parameterPresenter.IsProjectSpecific Then
            _documents.First.Parameter(parameterPresenter.ParameterPath) = parameterPresenter.Value
        Else
            For Each document In _selectedDocuments
                Try
                    document.Parameter(parameterPresenter.ParameterPath) = parameterPresenter.Value
                Catch ex As System.Collections.Generic.KeyNotFoundException
                    'Not a valid key for the document, ignore.
                    Continue For
                End Try
            Next
        End If
        ' Skipping while the mode is working keeps a file name update from starting in the middle
        ' of a running copy.
        If _mode.IsWorking = False Then
            _mode.BeginUpdateFileNames()
        End If
    End Sub

    ''' <summary>
    ''' Derives each parameter's displayed value from the selection. Example: selected values "A",
    ''' "A", "B" keep "A" for the first two, then the mismatch sets the value to Nothing and marks
    ''' the parameter contradictory. Documents without the path are skipped, and an empty selection
    ''' leaves Nothing and not contradictory.
    ''' </summary>
    Private Sub SelectionsChanged(e As System.Reactive.EventPattern(Of Specialized.NotifyCollectionChangedEventArgs))
        UpdateCommandState()
        For Each parameter As DocumentParameterPresenter In _documentParameters
            Dim value As Object = Nothing
            Dim isContradictory As Boolean = False
            ' ToArray takes a snapshot because this runs on the throttle's thread while the
            ' selection may still be changing.
            For Each document In _selectedDocuments.ToArray

                Dim docValue As Object
                Try
                    docValue = document.Parameter(parameter.ParameterPath)
                Catch ex As System.Collections.Generic.KeyNotFoundException
                    'Not a valid key for the document, ignore.
                    Continue For
                End Try

                ' A Nothing seen before any real value does not count as a difference, but one
                ' seen after it does: values Nothing, "A" give "A", while "A", Nothing give a
                ' contradiction.
                If value Is Nothing And docValue IsNot Nothing Then
                    value = docValue
                ElseIf Not Object.Equals(value, docValue) Then
                    value = Nothing
                    isContradictory = True
                    Exit For
                End If
            Next
            ' Nothing is passed both when values conflict and when no selected document has the
            ' parameter; the IsContradictory flag tells these two cases apart.
            parameter.UpdateValue(value)
            parameter.IsContradictory = isContradictory
        Next
    End Sub

    ''' <summary>
    ''' Disposes the base first, then releases the selection and parameter subscriptions, disposes
    ''' the parameters and documents, and empties every collection.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _selectionSubscription.Dispose()
        For Each parameterSubscription In _documentParameterSubscriptions
            parameterSubscription.Dispose()
        Next
        For Each parameter In _documentParameters
            parameter.Dispose()
        Next
        _documentParameters.Clear()
        For Each parameter In _documentParameters
            parameter.Dispose()
        Next
        _documentParameters.Clear()
        ' Selected documents are only cleared here, not disposed; disposal happens through the
        ' document list below.
        _selectedDocuments.Clear()
        ' Iterates over a snapshot so the loop does not depend on the list staying unchanged while
        ' documents are disposed.
        For Each document In _documents.ToArray
            document.Dispose()
        Next
        _documents.Clear()
    End Sub

End Class
