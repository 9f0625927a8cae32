' Runs a copy as a non-interactive application sequence registered under "Copy".
' GetRequiredParameters declares the parameters, Initialize reads them and resolves a relative
' target directory, and Start activates the copy mode, loads a profile, subscribes this sequencer
' to the document context service and the mode, applies the given options, and starts the copy.
' Feeds from both sources flow into this sequencer's OnNext, OnError and OnCompleted handlers, and
' completion deactivates the mode and disposes both subscriptions. Start expects Initialize to
' have run, and OnCompleted expects Start to have set the mode and subscriptions.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.Mode
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik.CopyMode

<ApplicationSequencer("Copy")>
Public Class CopyModeSequencer
    Inherits ApplicationSequencer

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

    Private _sourceDocumentPath As String
    Private _targetDirectoryName As String
    Private _profilePath As String
    ''' <summary>
    ''' Nullable Booleans keep "not given" (Nothing) apart from an explicit False, so Start can
    ''' leave the mode's own setting in place for any absent option.
    ''' </summary>
    Private _includeReferencedDocuments As Boolean?
    Private _recurseReferencedDocuments As Boolean?
    Private _includeSuppressedComponents As Boolean?
    Private _openCopiedDocument As Boolean?

    Public ReadOnly Property SourceDocumentPath As String
        Get
            Return _sourceDocumentPath
        End Get
    End Property
    Public ReadOnly Property TargetDirectoryName As String
        Get
            Return _targetDirectoryName
        End Get
    End Property
    Public ReadOnly Property ProfilePath As String
        Get
            Return _profilePath
        End Get
    End Property
    Public ReadOnly Property IncludeReferencedDocuments As Boolean?
        Get
            Return _includeReferencedDocuments
        End Get
    End Property
    Public ReadOnly Property RecurseReferencedDocuments As Boolean?
        Get
            Return _recurseReferencedDocuments
        End Get
    End Property
    ''' <summary>
    ''' Whether or not to copy suppressed components.
    ''' </summary>
    Public ReadOnly Property IncludeSuppressedComponents As Boolean?
        Get
            Return _includeSuppressedComponents
        End Get
    End Property
    Public ReadOnly Property OpenCopiedDocument As Boolean?
        Get
            Return _openCopiedDocument
        End Get
    End Property

    ''' <summary>
    ''' The names declared here are the keys Initialize reads back from the converted dictionary, so
    ''' renaming one means changing both places.
    ''' </summary>
    Public Overrides Function GetRequiredParameters() As ApplicationSequencerParameterInfo()
        Dim parameters As New List(Of ApplicationSequencerParameterInfo)
        parameters.Add(New ApplicationSequencerParameterInfo("SourceDocument", GetType(String), False, "Source document path. Optional. If not specified, the currently active document is copied.", "-SourceDocument ""C:\Projects\MyProject\MainAssembly.SLDASM""", Nothing))
        parameters.Add(New ApplicationSequencerParameterInfo("TargetDirectory", GetType(String), False, "Target directory for copied files.", "-TargetDirectory ""C:\Projects\NewProject\""", Nothing))
        parameters.Add(New ApplicationSequencerParameterInfo("Profile", GetType(String), False, "Path for profile file from which to read settings.", "-Profile ""C:\Settings\MySettings.cwpx", Nothing))
        parameters.Add(New ApplicationSequencerParameterInfo("IncludeReferencedDocuments", GetType(Boolean), False, "Include externally referenced documents. Optional.", "-IncludeReferencedDocuments True|False", Nothing))
        parameters.Add(New ApplicationSequencerParameterInfo("RecurseReferencedDocuments", GetType(Boolean), False, "Recurse externally referenced documents. Optional.", "-RecurseReferencedDocuments True|False", Nothing))
        parameters.Add(New ApplicationSequencerParameterInfo("IncludeSuppressedComponents", GetType(Boolean), False, "Include suppressed components. Optional.", "-RecurseReferencedDocuments True|False", Nothing))
        parameters.Add(New ApplicationSequencerParameterInfo("OpenCopiedDocument", GetType(Boolean), False, "Open copied document after copying. Optional.", "-OpenCopiedDocument True|False", Nothing))
        Return parameters.ToArray
    End Function

    Public Overrides Sub Initialize(parameters As System.Collections.Generic.Dictionary(Of String, Object))
        ' Indexing a Dictionary throws KeyNotFoundException for an absent key, so the reads below
        ' rely on the converted dictionary holding every declared name.
        Dim values As Dictionary(Of String, Object) = ConvertParameters(parameters)
        _sourceDocumentPath = values("SourceDocument")
        _targetDirectoryName = values("TargetDirectory")
        ' Example: a target of "Out\Copies" with current directory D:\Jobs has no leading
        ' separator, so it becomes "\Out\Copies" and then "D:\Jobs\Out\Copies"; rooted, empty or
        ' missing values are left unchanged.
        If Not String.IsNullOrEmpty(_targetDirectoryName) Then
            If Not IO.Path.IsPathRooted(_targetDirectoryName) Then
                If Not _targetDirectoryName.StartsWith(IO.Path.DirectorySeparatorChar) Then
                    _targetDirectoryName = IO.Path.DirectorySeparatorChar & _targetDirectoryName
                End If
                _targetDirectoryName = IO.Directory.GetCurrentDirectory & _targetDirectoryName
            End If
        End If
        _profilePath = values("Profile")
        ' Each value is converted implicitly to a nullable Boolean, so a Nothing value leaves the
        ' option empty rather than False.
        _includeReferencedDocuments = values("IncludeReferencedDocuments")
        _recurseReferencedDocuments = values("RecurseReferencedDocuments")
        _includeSuppressedComponents = values("IncludeSuppressedComponents")
        _openCopiedDocument = values("OpenCopiedDocument")
    End Sub

    Private _copyModeSubscription As IDisposable
    Private _copyMode As CopyMode
    Private _documentContextSubscription As IDisposable

    Public Overrides Sub Start()
        NotifyOnNext(New ApplicationSequencerFeed("Activating Copy Mode...", Me.GetType.Name, TraceLevel.Verbose))
        'Activate copy mode.
        Dim copyModeDescriptor As IApplicationModeDescriptor = Application.AvailableModes.Item(GetType(CopyMode))
        Application.ActivateMode(copyModeDescriptor)
        _copyMode = Application.ActiveMode

        'If no profile was specified, and a profile was set in settings, use the profile set in settings.
        If String.IsNullOrEmpty(_profilePath) Then
            Dim sResource As SettingResource = TryCast(_copyMode.Application.Settings, SettingResource)
            If sResource IsNot Nothing Then
                _profilePath = sResource.Sections("Copy").Settings("ActiveCopyProfile").Value
            End If
        End If
        ' The two caught failures are reported through NotifyOnError rather than rethrown, so the
        ' code after the Try still runs with the mode's existing settings; any other exception
        ' leaves Start.
        If Not String.IsNullOrEmpty(_profilePath) Then
            'If we have a profile path, load the profile.
            Try
                NotifyOnNext(New ApplicationSequencerFeed("Loading ObveVik Profile...", Me.GetType.Name))
                _copyMode.LoadProfile(_profilePath)
            Catch ex As ObveVik.ProfileException
                NotifyOnError(New UserFriendlyException($"Failed to load ObveVik profile: {ex.Message}", ex))
            Catch ex As IO.FileNotFoundException
                NotifyOnError(New UserFriendlyException($"ObveVik profile not found: {_profilePath}", ex))
            End Try
        End If

        'Connect to the document context service.
        Dim contextService = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)
        ' Subscribing before the copy is started means feeds raised as soon as copying begins are
        ' not missed.
        _documentContextSubscription = contextService.Subscribe(AddressOf OnNext, AddressOf OnError, AddressOf OnCompleted)
        'Connect to the copy mode.
        NotifyOnNext(New ApplicationSequencerFeed("Starting copy sequence...", Me.GetType.Name, TraceLevel.Verbose))
        _copyModeSubscription = _copyMode.Subscribe(AddressOf OnNext, AddressOf OnError, AddressOf OnCompleted)

        'Start the copy process.
        _copyMode.RootDocumentPath = _sourceDocumentPath
        _copyMode.TargetDirectoryName = _targetDirectoryName
        ' These options are applied after the profile load, so a value given on the command line
        ' overrides the profile's, while an absent one keeps it.
        If _includeReferencedDocuments.HasValue Then
            _copyMode.IncludeReferencedDocuments = _includeReferencedDocuments.Value
        End If
        If _recurseReferencedDocuments.HasValue Then
            _copyMode.RecurseReferencedDocuments = _recurseReferencedDocuments.Value
        End If
        If _includeSuppressedComponents.HasValue Then
            _copyMode.IncludeSuppressedComponents = _includeSuppressedComponents.Value
        End If
        If _openCopiedDocument.HasValue Then
            _copyMode.OpenCopiedDocument = _openCopiedDocument.Value
        End If
        ' Called only after every option is in place, since the copy reads them.
        _copyMode.ReadDocumentAndCopy()
    End Sub

    Public Overrides Sub Cancel()
        ' Looks up the active mode instead of using _copyMode; if no mode is active or another
        ' mode is active, TryCast gives Nothing and the call does nothing.
        Dim activeCopyMode As CopyMode = TryCast(Application.ActiveMode, CopyMode)
        If activeCopyMode Is Nothing Then Return
        activeCopyMode.Cancel()
    End Sub

    ''' <summary>
    ''' Activating Nothing deactivates the copy mode; both subscriptions are then released before
    ''' the base completes the sequence.
    ''' </summary>
    Public Overrides Sub OnCompleted()
        _copyMode.Application.ActivateMode(Nothing)
        _copyMode = Nothing
        _copyModeSubscription.Dispose()
        _copyModeSubscription = Nothing
        _documentContextSubscription.Dispose()
        _documentContextSubscription = Nothing
        MyBase.OnCompleted()
    End Sub

    Public Overrides Sub OnNext(value As IFeed)
        MyBase.OnNext(value)
    End Sub

End Class
