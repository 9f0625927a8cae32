Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A message shown with a row of a batch mode (print, export, copy): its text, its level and
    ''' the row it belongs to.
    ''' </summary>
    Public MustInherit Class BatchModeItemMessagePresenter
        Inherits SolbeLia.Library.PresenterBase

        Private ReadOnly _modePresenter As BatchModePresenter
        Private ReadOnly _message As String
        Private ReadOnly _level As LogLevel
        Private ReadOnly _itemPresenter As TableViewItemPresenter

        Protected Sub New(modePresenter As BatchModePresenter, message As String, level As LogLevel, item As TableViewItemPresenter)
            MyBase.New(modePresenter.ServiceContainer)
            _modePresenter = modePresenter
            _message = message
            _level = level
            _itemPresenter = item
        End Sub

        Public ReadOnly Property ModePresenter As BatchModePresenter
            Get
                Return _modePresenter
            End Get
        End Property

        Public ReadOnly Property ItemPresenter As TableViewItemPresenter
            Get
                Return _itemPresenter
            End Get
        End Property

        Public Overridable ReadOnly Property Level As LogLevel
            Get
                Return _level
            End Get
        End Property

        Public Overridable ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property

        Public Overridable ReadOnly Property DetailedMessage As String
            Get
                Return Message
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A message that a check of the row raises while the check fails.
    ''' </summary>
    Public MustInherit Class BatchModeItemValidationMessagePresenter
        Inherits BatchModeItemMessagePresenter

        Private _isValid As Boolean = True

        Protected Sub New(modePresenter As BatchModePresenter, message As String, level As LogLevel, item As TableViewItemPresenter)
            MyBase.New(modePresenter, message, level, item)
        End Sub

        Protected MustOverride Function OnValidate() As Boolean

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _isValid
            End Get
        End Property

        ''' <summary>
        ''' Runs the check again; True when it passes.
        ''' </summary>
        Public Function Validate() As Boolean
            Dim valid = OnValidate()
            If valid <> _isValid Then
                _isValid = valid
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(IsValid)))
            End If
            Return valid
        End Function

    End Class

    ''' <summary>
    ''' A check of the file an output of the row writes (its name and folder).
    ''' </summary>
    Public MustInherit Class OutputFileValidationMessage
        Inherits BatchModeItemValidationMessagePresenter

        Private ReadOnly _outputType As PrintModeOutputTypePresenter

        Protected Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputType As PrintModeOutputTypePresenter)
            MyBase.New(modePresenter, Nothing, LogLevel.Error, item)
            _outputType = outputType
        End Sub

        Public ReadOnly Property OutputType As PrintModeOutputTypePresenter
            Get
                Return _outputType
            End Get
        End Property

        ''' <summary>
        ''' Only file outputs are checked; a printer output always passes.
        ''' </summary>
        Protected Overrides Function OnValidate() As Boolean
            Dim file = TryCast(_outputType, PrintModeOutputFilePresenter)
            Return file Is Nothing OrElse OnValidateFile(file)
        End Function

        Protected Overridable Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
            Return True
        End Function

    End Class

    ''' <summary>
    ''' An error an output or a step of the row reported.
    ''' </summary>
    Public Class GeneralError
        Inherits BatchModeItemMessagePresenter

        Private ReadOnly _exception As Exception

        Public Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, message As String, exception As Exception)
            MyBase.New(modePresenter, message, LogLevel.Error, item)
            _exception = exception
        End Sub

        Public ReadOnly Property Exception As Exception
            Get
                Return _exception
            End Get
        End Property

        Public Overrides ReadOnly Property DetailedMessage As String
            Get
                If _exception Is Nothing Then Return Message
                Return _exception.ToString()
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Information an output or a step of the row reported.
    ''' </summary>
    Public Class InfoMessage
        Inherits BatchModeItemMessagePresenter

        Public Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, message As String)
            MyBase.New(modePresenter, message, LogLevel.Info, item)
        End Sub

    End Class

    ''' <summary>
    ''' A state of a batch mode (browse, initial, reading, waiting for input, processing, final,
    ''' error). The mode presenter shows one state at a time and calls Enter when it becomes
    ''' current.
    ''' </summary>
    Public MustInherit Class BatchModeStatePresenter
        Inherits SolbeLia.Library.PresenterBase

        Private ReadOnly _modePresenter As BatchModePresenter

        Protected Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter.ServiceContainer)
            _modePresenter = modePresenter
        End Sub

        Public ReadOnly Property ModePresenter As BatchModePresenter
            Get
                Return _modePresenter
            End Get
        End Property

        Friend Overridable Sub Enter()
        End Sub

    End Class

    ''' <summary>
    ''' Base of PrintModeInitialStatePresenter: a document is open, so its rows are read next.
    ''' </summary>
    Public MustInherit Class BatchModeInitialStatePresenter
        Inherits BatchModeStatePresenter

        Protected Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

        Friend Overrides Sub Enter()
            ModePresenter.ChangeState(ModePresenter.CreateReadingStatePresenter())
        End Sub

    End Class

    ''' <summary>
    ''' Base of PrintModeReadingStatePresenter: fills the table with the rows of the active
    ''' document, then waits for the user's input.
    ''' </summary>
    Public MustInherit Class BatchModeReadingStatePresenter
        Inherits BatchModeStatePresenter

        Protected Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

        Public Overridable Function GetLatestBatchProcess() As BatchProcess
            Return Nothing
        End Function

        Friend Overrides Sub Enter()
            Dim modePresenter = Me.ModePresenter
            Dim grid = modePresenter.ActiveGrid
            If grid Is Nothing Then
                modePresenter.ChangeState(modePresenter.CreateWaitForInputStatePresenter())
                Return
            End If
            grid.Update(Threading.CancellationToken.None,
                        Sub() Dispatcher.BeginInvoke(New Action(
                            Sub()
                                ' A state entered meanwhile (a resumed batch) stays.
                                If modePresenter.CurrentStatePresenter Is Me Then modePresenter.ChangeState(modePresenter.CreateWaitForInputStatePresenter())
                            End Sub)))
        End Sub
    End Class

    ''' <summary>
    ''' Base of PrintModeBrowseForDocumentStatePresenter: no document is open.
    ''' </summary>
    Public MustInherit Class BatchModeBrowseForDocumentStatePresenter
        Inherits BatchModeStatePresenter

        Protected Sub New(modePresenter As BatchModePresenter)
            MyBase.New(modePresenter)
        End Sub

    End Class

    ''' <summary>
    ''' Base of PrintModePresenter: the current state, the selected batch profile, the target
    ''' directory and the vault the outputs go to.
    ''' </summary>
    Public MustInherit Class BatchModePresenter
        Inherits DocumentManagerModePresenter

        Private _currentStatePresenter As BatchModeStatePresenter
        Private _selectedProfile As BatchModeProfileSection
        Private _targetDirectory As String

        Protected Sub New(mode As BatchMode)
            MyBase.New(mode)
            If mode.ModeSection IsNot Nothing Then
                _selectedProfile = mode.ModeSection.FindChildren(Of BatchModeProfileSection)().FirstOrDefault()
            End If
            If _selectedProfile IsNot Nothing AndAlso _selectedProfile.DefaultTargetDirectory IsNot Nothing Then
                _targetDirectory = _selectedProfile.DefaultTargetDirectory.FullName
            End If
        End Sub

        Public ReadOnly Property CurrentStatePresenter As BatchModeStatePresenter
            Get
                Return _currentStatePresenter
            End Get
        End Property

        Public ReadOnly Property CurrentState As BatchModeStatePresenter
            Get
                Return _currentStatePresenter
            End Get
        End Property

        ''' <summary>
        ''' Shows the new state in place of the current one and lets it start its work.
        ''' </summary>
        Friend Sub ChangeState(newState As BatchModeStatePresenter)
            Dim oldState = _currentStatePresenter
            _currentStatePresenter = newState
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(CurrentStatePresenter)))
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(CurrentState)))
            If oldState IsNot Nothing AndAlso oldState IsNot newState Then oldState.Dispose()
            If newState IsNot Nothing Then newState.Enter()
        End Sub

        ''' <summary>
        ''' The batch profile (outputs, columns, custom actions) the rows are processed with.
        ''' </summary>
        Public Property SelectedProfile As BatchModeProfileSection
            Get
                Return _selectedProfile
            End Get
            Set(value As BatchModeProfileSection)
                If _selectedProfile Is value Then Return
                _selectedProfile = value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(SelectedProfile)))
                OnSelectedProfileChanged()
            End Set
        End Property

        Public Property TargetDirectory As String
            Get
                Return _targetDirectory
            End Get
            Set(value As String)
                If _targetDirectory = value Then Return
                _targetDirectory = value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(TargetDirectory)))
                OnTargetDirectoryChanged()
            End Set
        End Property

        ''' <summary>
        ''' True when the next process state makes a new batch of the checked rows rather than taking
        ''' up the latest unfinished one.
        ''' </summary>
        Friend Property StartNewBatch As Boolean

        ''' <summary>
        ''' The batch the process state ran last; the final and error states show its outcome.
        ''' </summary>
        Friend Property LastBatchProcess As BatchProcess

        ''' <summary>
        ''' The grid of the active tab of the table view; Nothing before the table view has one.
        ''' </summary>
        Friend ReadOnly Property ActiveGrid As TableViewGridPresenter
            Get
                Dim tableView = TableViewPresenter
                If tableView Is Nothing OrElse tableView.ActiveTab Is Nothing Then Return Nothing
                Return tableView.ActiveTab.ContentPresenter
            End Get
        End Property

        ''' <summary>
        ''' Apply starts processing the checked rows.
        ''' </summary>
        Protected Overrides Sub Apply()
            StartBatch()
        End Sub

        ''' <summary>
        ''' Runs a new batch of the checked rows.
        ''' </summary>
        Friend Sub StartBatch()
            StartNewBatch = True
            ChangeState(CreateProcessStatePresenter())
        End Sub

        ''' <summary>
        ''' The vault view whose local folder holds the path; Nothing when the path is outside every
        ''' vault or no vault service is there.
        ''' </summary>
        Friend Function GetVaultView(path As String) As IVaultView
            If String.IsNullOrEmpty(path) Then Return Nothing
            Dim vaultService = Mode.Application.GetService(Of IVaultService)()
            If vaultService Is Nothing OrElse Not vaultService.IsAvailable Then Return Nothing
            Return vaultService.Views.FirstOrDefault(
                Function(v) Not String.IsNullOrEmpty(v.VaultPath) AndAlso
                            path.StartsWith(v.VaultPath.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' An open connection to the view's vault, logged in as the profile's vault section says
        ''' (automatic login when the profile names no such vault).
        ''' </summary>
        Friend Function GetVaultConnection(view As IVaultView) As IVaultConnection
            Dim vaultService = Mode.Application.GetService(Of IVaultService)()
            Dim section = Mode.Application.Profile.Root.FindChildren(Of EpdmVaultSection)().
                FirstOrDefault(Function(v) String.Equals(v.VaultName, view.VaultName, StringComparison.OrdinalIgnoreCase))
            Dim connection = If(section Is Nothing,
                                vaultService.GetConnection(view.VaultName, True, Nothing, Nothing),
                                vaultService.GetConnection(view.VaultName, section.AutoLogin, section.User, section.Password))
            If Not connection.IsOpen Then connection.OpenConnection()
            Return connection
        End Function

        Friend Overridable Function CreateBrowseForModelStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateInitialStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateReadingStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateProcessStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateWaitForInputStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateFinalStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateErrorStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Protected Overridable Sub OnSelectedProfileChanged()
        End Sub
        Protected Overridable Sub OnTargetDirectoryChanged()
        End Sub
        Protected Overridable Sub UpdateColumns()
        End Sub
        Protected Overridable Function ProcessStepItemsFor(item As TableViewItemPresenter) As IEnumerable(Of Object)
            Return Nothing
        End Function

        ''' <summary>
        ''' The items of the row whose batch process steps are run (outputs in print mode).
        ''' </summary>
        Friend Function GetProcessStepItems(item As TableViewItemPresenter) As IEnumerable(Of Object)
            Return If(ProcessStepItemsFor(item), Enumerable.Empty(Of Object)())
        End Function
    End Class

End Namespace
