' Runs an export from sequencer parameters. GetRequiredParameters declares two string parameters,
' and Initialize stores their values. Start activates the ExportMode and resolves a profile,
' falling back to the "ActiveExportProfile" setting when none was given, then loads it. It then
' subscribes this sequencer to both the document context service and the export mode, and calls
' ReadDocument on the stored source path. Feeds from both sources arrive in OnNext. OnCompleted
' deactivates the mode and disposes both subscriptions, so Start must have run before it.
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration
Imports Microsoft.Practices.ServiceLocation
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Settings
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

<Global.SolbeLia.Interfaces.Application.ApplicationSequencerAttribute("Export")> _
Public Class ExportModeSequencer
    Inherits ApplicationSequencer
#Region " Private Fields "

    ''' <summary>
    ''' Set in Initialize and handed unchanged to ExportMode.RootDocumentPath in Start.
    ''' </summary>
    Private _sourceDocumentPath As String
    ''' <summary>
    ''' When empty after Initialize, Start replaces it with the stored default profile path, if the
    ''' settings provide one.
    ''' </summary>
    Private _profilePath As String
    Private _exportMode As ExportMode
    ''' <summary>
    ''' Both subscriptions are created in Start and disposed and cleared in OnCompleted.
    ''' </summary>
    Private _exportModeSubscription As IDisposable
    Private _documentContextSubscription As IDisposable

#End Region
#Region " Public Constructor "

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

#End Region 'Public Constructor
#Region " Public Properties "

    Public ReadOnly Property SourceDocumentPath As String
        Get
            Return _sourceDocumentPath
        End Get
    End Property

    Public ReadOnly Property ProfilePath As String
        Get
            Return _profilePath
        End Get
    End Property

#End Region
#Region " Public Methods "

    ''' <summary>
    ''' Each entry carries a name, a type, a flag, a description and an example usage string; both
    ''' descriptions call the parameter optional.
    ''' </summary>
    Public Overrides Function GetRequiredParameters() As ApplicationSequencerParameterInfo()
        Dim parameters As New List(Of ApplicationSequencerParameterInfo)

        With parameters
            .Add(New ApplicationSequencerParameterInfo("SourceDocument", GetType(String), False,
                "Source document path. Optional. If not specified, the currently active document is exported.",
                "-SourceDocument ""C:\Projects\MyProject\MainAssembly.SLDASM"""))

            .Add(New ApplicationSequencerParameterInfo("Profile", GetType(String), False,
                "Path for profile file from which to read settings.", "-Profile ""C:\Settings\MySettings.cwpx"))

        End With

        Return parameters.ToArray
    End Function

    ''' <summary>
    ''' Both keys are read by direct indexing of the converted dictionary, so ConvertParameters must
    ''' yield entries named "SourceDocument" and "Profile".
    ''' </summary>
    Public Overrides Sub Initialize(parameters As System.Collections.Generic.Dictionary(Of String, Object))

        ' Convert parameters.
        Dim param As Dictionary(Of String, Object) = ConvertParameters(parameters)

        _sourceDocumentPath = CStr(param("SourceDocument"))
        _profilePath = CStr(param("Profile"))

    End Sub

    Public Overrides Sub Start()

        NotifyOnNext(New ApplicationSequencerFeed("Activating Export Mode...", Me.GetType.Name, System.Diagnostics.TraceLevel.Verbose))

        ' Activate the Export Mode.
        Dim exportModeDescriptor As IApplicationModeDescriptor = Application.AvailableModes.Item(GetType(ExportMode))
        ' The mode is activated first and then read back from ActiveMode; DirectCast throws
        ' InvalidCastException if the active mode is not an ExportMode.
        Application.ActivateMode(exportModeDescriptor)
        _exportMode = DirectCast(Application.ActiveMode, ExportMode)

        ' If a profile is not specified, try to set the default export profile.
        If String.IsNullOrEmpty(_profilePath) Then
            ' TryCast means that settings of any other type skip the fallback, leaving the profile
            ' path empty.
            Dim settings As SettingResource = TryCast(_exportMode.Application.Settings, SettingResource)
            If settings IsNot Nothing Then
                ' The fallback may itself be empty, in which case the next block loads no profile.
                _profilePath = settings.Sections("Copy").Settings("ActiveExportProfile").Value
            End If
        End If

        ' If a profile path is specified or determined, try to apply it.
        If Not String.IsNullOrEmpty(_profilePath) Then
            ' Only ProfileException and FileNotFoundException are caught; they are reported
            ' through NotifyOnError and the export still proceeds. Any other exception leaves
            ' Start.
            Try
                'Load profile.
                NotifyOnNext(New ApplicationSequencerFeed("Loading ObveVik Profile...", Me.GetType.Name))
                _exportMode.LoadProfile(_profilePath)
            Catch ex As ProfileException
                NotifyOnError(New UserFriendlyException(String.Format("Failed to load ObveVik profile: {0}", ex.Message), ex))
            Catch ex As System.IO.FileNotFoundException
                NotifyOnError(New UserFriendlyException(String.Format("ObveVik profile not found: {0}", _profilePath), ex))
            End Try
        End If

        ' Subscribe to document context.
        Dim documentContext As IDocumentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)
        ' Feeds from the document context go through the same OnNext, OnError and OnCompleted
        ' handlers as those from the export mode.
        _documentContextSubscription = documentContext.Subscribe(AddressOf OnNext, AddressOf OnError, AddressOf OnCompleted)

        'Export.
        NotifyOnNext(New ApplicationSequencerFeed("Starting export sequence...", Me.GetType.Name, System.Diagnostics.TraceLevel.Verbose))
        ' Subscribing before setting the path and calling ReadDocument ensures that feeds raised
        ' during the read reach this sequencer.
        _exportModeSubscription = _exportMode.Subscribe(AddressOf OnNext, AddressOf OnError, AddressOf OnCompleted)
        _exportMode.RootDocumentPath = _sourceDocumentPath
        _exportMode.ReadDocument()
    End Sub

    ''' <summary>
    ''' Reads the application's active mode rather than _exportMode, so it still works once
    ''' OnCompleted has cleared the field; it does nothing when no ExportMode is active.
    ''' </summary>
    Public Overrides Sub Cancel()
        Dim m As ExportMode = TryCast(Me.Application.ActiveMode, ExportMode)

        If m Is Nothing Then Exit Sub

        m.Cancel()
    End Sub

    ''' <summary>
    ''' Passing Nothing to ActivateMode deactivates the export mode. Both subscriptions are then
    ''' released before the base class finishes completion.
    ''' </summary>
    Public Overrides Sub OnCompleted()
        ' Deactivate mode.
        _exportMode.Application.ActivateMode(Nothing)
        _exportMode = Nothing
        _exportModeSubscription.Dispose()
        _exportModeSubscription = Nothing
        _documentContextSubscription.Dispose()
        _documentContextSubscription = Nothing

        MyBase.OnCompleted()
    End Sub

    ''' <summary>
    ''' Feeds are passed to the base class unchanged.
    ''' </summary>
    Public Overrides Sub OnNext(value As IFeed)
        MyBase.OnNext(value)
    End Sub

#End Region  'Public Methods
#Region " Private Methods "

#End Region  'Private Methods
End Class
