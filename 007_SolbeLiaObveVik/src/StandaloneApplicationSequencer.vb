Imports System.Threading.Tasks
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Class for starting/running the standalone application.
    ''' </summary>
    ''' <seealso cref="ApplicationSequencer" />
    <ApplicationSequencer("RunStandaloneApplication")>
    Public Class StandaloneApplicationSequencer
        Inherits ApplicationSequencer

        ''' <summary>
        ''' Created anew by each Start call.
        ''' </summary>
        Private _cancellationToken As CancellationTokenSource
        Private _modeName As String
        Private _profilePath As String
        Private _synchronizeLists As Boolean = False
        ''' <summary>
        ''' Nothing here is the zero value, so no synchronization flags are set until ParseSyncModes
        ''' adds some.
        ''' </summary>
        Private _syncModes As ListSynchronizationMode = Nothing
        Private _documentPath As String

        Public Sub New(application As IApplication)
            MyBase.New(application)
        End Sub

        ''' <summary>
        ''' Gets the application.
        ''' </summary>
        ''' <value> The application. </value>
        Public Overloads ReadOnly Property Application As Application
            Get
                ' Throws InvalidCastException if the base application is not this project's
                ' Application type.
                Return DirectCast(MyBase.Application, Application)
            End Get
        End Property

        ''' <summary>
        ''' Cancels this instance.
        ''' </summary>
        Public Overrides Sub Cancel()
            If Me._cancellationToken Is Nothing Then
                Return
            End If
            If (Me._cancellationToken.IsCancellationRequested) Then
                OnNext(New ApplicationSequencerFeed("Already cancelled", Me))
                Return
            End If
            Me._cancellationToken.Cancel()
        End Sub

        ''' <summary>
        ''' Starts this instance.
        ''' </summary>
        Public Overrides Sub Start()
            ' Start assigns this source, so Cancel relies on Start having run first.
            Me._cancellationToken = New CancellationTokenSource()
            Try
                ' An empty path means no profile file is loaded and the active profile stays in
                ' use.
                If String.IsNullOrEmpty(_profilePath) Then
                    ' No profile specified -> continue with active profile
                    OnNext(New ApplicationSequencerFeed("Using current profile: " + Application.ApplicationSettings.ActiveProfile, Me))
                Else
                    ' A missing file ends Start here; the exception is caught below and reported
                    ' through OnError.
                    If Not System.IO.File.Exists(_profilePath) Then
                        Throw New UserFriendlyException("Failed to start application workflow, profile not found: " + _profilePath)
                    Else
                        OnNext(New ApplicationSequencerFeed("Loading profile: " + _profilePath, Me))
                        Application.ActivateProfile(_profilePath, False, False)
                        If (_synchronizeLists) Then
                            Me.NotifyOnNext(new Global.SolbeLia.Library.FeedBase("Synchronizing lists with synchronization modes:",Me,TraceLevel.Error))
                            For Each syncMode As ListSynchronizationMode In [Enum].GetValues(GetType(ListSynchronizationMode))
                                ' Flag test: a member is listed only when all its bits are set in
                                ' _syncModes. A member with value 0 always passes.
                                If (_syncModes And syncMode) = syncMode Then
                                    Me.NotifyOnNext(new Global.SolbeLia.Library.FeedBase(syncMode.ToString(),Me,TraceLevel.Error))
                                End If
                            Next
                            ' if data synchronization is enabled, then it is done now, after the profile activation
                            Application.SynchronizeCache(Nothing, _syncModes)
                        End If
                    End If
                End If
                ' execute pending workflow tasks
                Application.RunPendingTasks()

                ' check user-specified mode
                If String.IsNullOrEmpty(_modeName) Then
                    ' no mode specified -> show the Home mode as default startup mode
                    Application.ActivateHomeMode()
                Else
                    ' Mode names match case-insensitively under the current culture.
                    Dim propertiesMode = Application.Profile.Root.FindChild(Of PropertiesModeSection)(Function(a) String.Equals(a.Name, _modeName, StringComparison.CurrentCultureIgnoreCase))
                    If propertiesMode Is Nothing Then
                        ' default to Home mode if the specified mode isn't found
                        ' also display an error message
                        Dim message = New System.Text.StringBuilder()
                        message.Append("Mode not found: ")
                        message.AppendLine(_modeName)
                        ' The debug runner reports the error and completes without switching to
                        ' Home mode.
                        If Application.Host.HostType = ApplicationHostType.DebugRunner Then
                            ' report the error if this is a debug runner so that it is visible during
                            ' custom create mode debugging
                            ' NOTICE: Don't throw an user friendly exception because it would terminate the debug application immediately
                            ' and the user would never get the chance to notice the message.
                            Me.NotifyOnNext(new Global.SolbeLia.Library.FeedBase(message.ToString(),Me,TraceLevel.Error))
                            ' Completion is signalled at once here, unlike the Properties mode
                            ' branch.
                            OnCompleted()
                        ElseIf Application.Host.HostType = ApplicationHostType.Console Then
                            ' A console has no notifications to show: the message is its error.
                            OnError(New UserFriendlyException(message.ToString()))
                        Else
                            ' in all other cases log the error and continue
                            Application.Presenter.Notifications.Notify(message.ToString(), Nothing)
                            Application.ActivateHomeMode()
                            OnCompleted()
                        End If
                    Else
                        ' display the Properties mode
                        Application.ActivatePropertiesMode(propertiesMode, Sub(cancellationToken) OnCompleted())
                        ' Runs tasks queued since the earlier call.
                        Application.RunPendingTasks()
                    End If
                End If
                ' open the specified document (if any) after the application is initialized
                If (Not String.IsNullOrEmpty(_documentPath)) AndAlso System.IO.File.Exists(_documentPath) Then
                    ' A missing or empty document path is skipped without a message. The open is
                    ' queued as an application task, which the caller runs with the others.
                    Me.Application.EnqueueTask(Sub() Me.Application.OpenDocument(_documentPath), "Open document", Nothing, Nothing, False, False)
                End If
            Catch ex As Exception
                ' Failures in Start are reported through OnError instead of being thrown to the
                ' caller.
                OnError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Get parameters required by this test case
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function GetRequiredParameters() As ApplicationSequencerParameterInfo()
            ' Initialize also reads SynchronizeLists and SynchronizationModes, which are not
            ' listed here.
            Return New List(Of ApplicationSequencerParameterInfo) From {
                New ApplicationSequencerParameterInfo("Document", GetType(String), False, "Document to open", "-Document ""/path/to/Foo.sldprt"""),
                New ApplicationSequencerParameterInfo("Mode", GetType(String), False, "Mode to activate", "-Mode Properties"),
                New ApplicationSequencerParameterInfo("Activity", GetType(String), False, "Workflow name", "-Name ApplicationWorkflow1"),
                New ApplicationSequencerParameterInfo("Profile", GetType(String), False, "Path to ObveVik profile", "-Profile ""C:\MyProfile.cwpx""")}.ToArray()
        End Function

        ''' <summary>
        ''' Initializes the specified parameters.
        ''' </summary>
        ''' <param name="parameters">The parameters.</param>
        Public Overrides Sub Initialize(parameters As Generic.Dictionary(Of String, Object))
            ' Each recognized key is removed from p after it is read.
            Dim p = MyBase.ConvertParameters(parameters)

            ' extract all the custom parameters
            If p.ContainsKey("Document") Then
                _documentPath = CType(p("Document"), String)
                p.Remove("Document")
            End If
            If p.ContainsKey("Profile") Then
                ' get the profile path - either specified by user or the active profile from settings.
                _profilePath = CType(p("Profile"), String)
                p.Remove("Profile")
                ' An empty Profile value falls back to the active profile from settings, so Start
                ' then loads that file and needs it to exist.
                If String.IsNullOrEmpty(_profilePath) Then
                    ' if no path is specified, then get the current active profile from settings 
                    _profilePath = Application.Settings.ActiveProfile
                End If
            End If
            If p.ContainsKey("Mode") Then
                _modeName = CType(p("Mode"), String)
                p.Remove("Mode")
            End If

            ' Only the presence of SynchronizeLists counts, not its value. SynchronizationModes is
            ' read only when it is present.
            If (p.ContainsKey("SynchronizeLists")) Then
                _synchronizeLists = True
                If p.ContainsKey("SynchronizationModes") Then
                    ParseSyncModes(CType(p("SynchronizationModes"), String))
                Else
                    ' Empty input selects every synchronization mode.
                    ParseSyncModes(String.Empty)
                End If

            End If

            ' The remaining parameters are left to the custom actions and exports.
            Application.CommandLineArguments = p

        End Sub

        ''' <summary>
        ''' Parses a semicolon-separated list of mode names into flags. For example "A;B" gives A Or
        ''' B. Names that fail to parse are skipped without notice.
        ''' </summary>
        Private Sub ParseSyncModes(value As String)
            Dim syncMode As ListSynchronizationMode
            If (String.IsNullOrWhiteSpace(value) = False) Then
                Dim modes = value.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)

                ' The loop reuses the parameter as its variable, so value holds one entry at a
                ' time here.
                For Each value In modes
                    syncMode = Nothing
                    ' This TryParse overload is case-sensitive and also accepts numeric strings.
                    If [Enum].TryParse(value, syncMode) Then
                        _syncModes = _syncModes Or syncMode
                    End If
                Next
            Else
                ' add all lists
                For Each mode In [Enum].GetValues(GetType(ListSynchronizationMode))
                    ' ORs every defined member value into the flags.
                    _syncModes = _syncModes Or CType(mode, Integer)
                Next
            End If
        End Sub

    End Class
End Namespace
