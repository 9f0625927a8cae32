' Acts as the application's startup mode: it tracks the path and type of the active CAD document,
' runs profile loading or list synchronization when activated, and shows license notices. The
' document fields are kept current in three ways: the UpdateActiveDocument override, a throttled
' subscription to the document context service, and tasks on the application queue that later
' refresh the HomeModePresenter. Activation runs in two steps: Activate(parameters) reads the
' options and the license, and the parameterless Activate runs DoActivate. On request, an
' interrupted batch export is resumed by switching to PrintMode. NoModesDesriptor and
' NoModesAvailablePresenter supply a placeholder mode entry built only from the descriptor's own
' type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports System.Reflection
Imports System.Reactive.Linq
Imports System.Threading
Imports System.Windows
Imports SolbeLia.Cad
Imports Cw6UsageProxy = SolbeLia.ObveVik.UsageProxy.ObveVik6

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Default mode at application startup.
    ''' </summary>
    <Mode()>
    Partial Public Class HomeMode
        Inherits ModeBase

        ''' <summary>
        ''' Created in DoActivate only when home mode event handling is enabled; Terminate disposes
        ''' it and sets it back to Nothing.
        ''' </summary>
        Private _documentContextServiceSubscription As IDisposable
        ''' <summary>
        ''' Decides whether DoActivate queues an incremental list synchronization; it starts as True
        ''' and the first Activate parameter can change it.
        ''' </summary>
        Private _synchronizeLists As Boolean = True
        ''' <summary>
        ''' Declared WithEvents so that _license_IsValidChanged runs on IsValidChanged; setting it
        ''' to Nothing in Terminate also detaches that handler.
        ''' </summary>
        Private WithEvents _license As ILicense
        ''' <summary>
        ''' Holds Nothing after UpdateActiveDocument finds no document, but String.Empty after a
        ''' NoActiveDocumentFeed, so readers must treat both as "no document".
        ''' </summary>
        Private _activeDocumentFileName As String
        Private _activeDocumentType As DocumentType?
        ''' <summary>
        ''' Usage-tracking object, created anew on each DoActivate and disposed in Terminate.
        ''' </summary>
        Private _state As IDisposable
        Private _userInterface As IUserInterface

        ''' <summary>
        ''' Every access goes through a cast to ObveVik.Application, so any other IApplication makes
        ''' the constructor throw InvalidCastException.
        ''' </summary>
        Public Sub New(application As IApplication)
            MyBase.New(application)

            ' No profile is loaded and the welcome screen was not closed - show it.
            If String.IsNullOrEmpty(CType(application, ObveVik.Application).Settings.ActiveProfile) AndAlso Not CType(application, ObveVik.Application).WelcomeScreenWasClosed Then CType(application, ObveVik.Application).ShowWelcomeScreen = True

            If Not CType(application, ObveVik.Application).ShowWelcomeScreen = True OrElse 1 = 1 Then
                Presenter = New HomeModePresenter(Me)
            Else
                Presenter = New WelcomeScreenPresenter(Me)
            End If
        End Sub    ' New

        ''' <summary>
        ''' Reads optional positional parameters: item 0 is the list-sync flag, and item 1 requests
        ''' a check for an interrupted export. For example, {False, True} turns list sync off and,
        ''' when EnableBatchModeRestart is set, queues CheckForOngoingExport.
        ''' </summary>
        Public Overrides Sub Activate(parameters() As Object)
            MyBase.Activate(parameters)

            _license = Application.License

            If parameters.Count > 0 Then _synchronizeLists = Convert.ToBoolean(parameters(0))
            ' The non-short-circuit And evaluates both operands; the check is queued only when
            ' both are True. A string parameter must read True or False, or Convert.ToBoolean
            ' throws.
            If parameters.Count > 1 AndAlso (Convert.ToBoolean(parameters(1)) And Application.Settings.EnableBatchModeRestart) Then
                Application.EnqueueTask(AddressOf CheckForOngoingExport, "Check for ongoing export")
            End If


        End Sub

        ''' <summary>
        ''' Runs from the parameterless Activate. It records the active document, falls back to
        ''' DocumentContextService.ActiveDocumentInfo when the base class has none, and queues a
        ''' reopen of a disposed document.
        ''' </summary>
        Private Sub DoActivate()
            _state = New Cw6UsageProxy.HomeMode
            ' Calls the override below, which also queues a presenter mode refresh; the branches
            ' that follow add the context-service fallback that the override lacks.
            UpdateActiveDocument(CancellationToken.None)

            If ActiveDocument Is Nothing Then
                Dim info = DocumentContextService.ActiveDocumentInfo
                If info IsNot Nothing Then
                    _activeDocumentFileName = info.Path
                    _activeDocumentType = info.Type
                End If
            ElseIf ActiveDocument.IsDisposed Then
                ' A disposed document still reports its FullPath, so the path is captured here
                ' before the reopen is queued; the document type keeps its previous value.
                _activeDocumentFileName = ActiveDocument.FullPath
                Application.EnqueueTask(Sub() Application.OpenDocument(_activeDocumentFileName), "Reload active document")
            Else
                _activeDocumentFileName = ActiveDocument.FullPath
                _activeDocumentType = ActiveDocument.Type
            End If

            ' Base activation runs after the document fields are filled and before the presenter's
            ' state is refreshed.
            MyBase.Activate()
            If Presenter IsNot Nothing AndAlso TypeOf Presenter Is HomeModePresenter Then CType(Presenter, HomeModePresenter).UpdateState()
            ' Mode and favourite-profile lists are refreshed later on the task queue rather than
            ' inline.
            Application.EnqueueTask(Sub()
                                        If Presenter IsNot Nothing AndAlso TypeOf Presenter Is HomeModePresenter Then
                                            Dim p = CType(Presenter, HomeModePresenter)
                                            p.UpdateAvailableModes()
                                            p.UpdateFavouriteProfiles()
                                        End If
                                    End Sub, "Updating presenter")

            Dim settings = Application.Settings

            ' Profile loading takes precedence: when the profile document is new and unsaved, or
            ' automatic reload is on, the active profile is loaded and no list synchronization is
            ' queued during this activation.
            If Application.Profile.DocumentIsNewAndHasNotYetBeenSaved OrElse
               settings.ReloadProfileAutomatically Then

                Application.EnqueueTask(Sub() LoadProfile(settings.ActiveProfile), "Load profile")
            ElseIf Application.Host.HostType <> ApplicationHostType.GarneRia AndAlso _synchronizeLists Then
                Application.EnqueueTask(Sub(token)
                                            ' The collection runs once the incremental sync has
                                            ' finished, and a failed sync is reported.
                                            Application.SynchronizeCacheAsync(token, ListSynchronizationMode.Incremental).ContinueWith(
                                                Sub(sync)
                                                    If sync.IsFaulted Then Application.SubmitError(Me, "Failed to synchronize lists: {0}", sync.Exception.GetBaseException().Message)
                                                    GC.Collect()
                                                End Sub)
                                        End Sub, "Synchronizing lists", Nothing, Nothing, True)
            End If

            ' With event handling disabled, events on the CAD session context are switched off and
            ' no subscription is made, so only UpdateActiveDocument changes the document fields.
            If Application.Settings.DisableHomeModeEventHandling Then
                Dim context = DocumentContextService.GetContext(DocumentContextType.CadSession)
                If context IsNot Nothing Then
                    context.DisableEvents()
                End If
            Else
                ' Only active-document and no-document feeds pass the filter. Throttle forwards a
                ' feed only after 100 ms with no newer one, so a quick series of document switches
                ' results in a single HandleDocumentContextServiceFeed call carrying the last
                ' feed.
                _documentContextServiceSubscription = DocumentContextService.
                    Where(Function(feed) TypeOf feed Is SolbeLia.Cad.ActiveDocumentChangedFeed OrElse
                                         TypeOf feed Is SolbeLia.Cad.NoActiveDocumentFeed).
                    Throttle(New TimeSpan(0, 0, 0, 0, 100)).
                    Subscribe(AddressOf HandleDocumentContextServiceFeed)
            End If

            ' During a security check a wait notice is shown, and its callback removes it from the
            ' notification list. Otherwise an invalid license is reported now, and later changes
            ' are handled by _license_IsValidChanged.
            If Application.IsCheckingSecurity Then
                Dim notifications = Application.Presenter.Notifications
                notifications.Notify("Verifying license, please wait.",
                                     Sub(p) notifications.Notifications.Remove(p))
            ElseIf _license IsNot Nothing Then
                If Not _license.IsValid Then
                    Application.Presenter.Notifications.Notify("License is not valid. Please activate license to continue using ObveVik.", Nothing)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Finds the latest BatchExport that has not completed. If its batch profile does not allow
        ''' continuing after a crash, the export file is deleted; otherwise PrintMode is activated
        ''' with the recorded mode section and moved to its process state.
        ''' </summary>
        Private Sub CheckForOngoingExport()
            Dim export As BatchExport = BatchExport.GetLatest
            If export IsNot Nothing AndAlso Not export.IsCompleted Then
                Dim section As ModeSection
                Dim app As Application = Application
                app.MainUserInterface.Activate()
                ' When the batch profile, the mode section or a PrintMode descriptor cannot be
                ' found, nothing further happens and the export file is left in place.
                Dim batchProfile = Application.Profile.Root.FindChild(Of PrintProfileSection)(export.BatchProfileRef)
                If batchProfile IsNot Nothing Then
                    If Not batchProfile.ContinueExportAfterCrash Then
                        Dim exportFile = New IO.FileInfo(export.FullPath)
                        If exportFile.Exists Then
                            exportFile.Delete()
                        End If
                    Else
                        section = Application.Profile.Root.FindChild(Of ModeSection)(export.ModeRef)
                        If section IsNot Nothing Then
                            Dim modeDescriptor = Application.AvailableModes.
                                    Where(Function(x) x.ModeType Is GetType(PrintMode)).
                                    FirstOrDefault()
                            If modeDescriptor IsNot Nothing Then
                                ' ActivateMode runs in its own task, and the state change and UI
                                ' activation are queued from inside that task, so both run after
                                ' the mode switch, when ActiveMode is the print mode.
                                app.EnqueueTask(Sub()
                                                    app.ActivateMode(modeDescriptor, section)
                                                    app.EnqueueTask(Sub()
                                                                        Dim printPresenter = CType(TryCast(app.ActiveMode, PrintMode).Presenter, PrintModePresenter)
                                                                        printPresenter.ChangeState(printPresenter.CreateProcessStatePresenter)
                                                                    End Sub, "Continue eport")
                                                    app.EnqueueTask(Sub()
                                                                        app.MainUserInterface.Activate()
                                                                    End Sub, "Acivate Main UI")
                                                End Sub, "Continue eport")
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Unlike DoActivate, no document clears both fields, and a disposed document is reopened
        ''' from the path stored earlier rather than from the document itself.
        ''' </summary>
        Public Overrides Sub UpdateActiveDocument(token As CancellationToken)
            MyBase.UpdateActiveDocument(token)
            If ActiveDocument Is Nothing Then
                _activeDocumentFileName = Nothing
                _activeDocumentType = Nothing
            ElseIf ActiveDocument.IsDisposed Then
                Application.EnqueueTask(Sub() Application.OpenDocument(_activeDocumentFileName), "Reload active document")
            Else
                _activeDocumentFileName = ActiveDocument.FullPath
                _activeDocumentType = ActiveDocument.Type
            End If
            If Presenter IsNot Nothing Then
                Application.EnqueueTask(Sub()
                                            If TypeOf Presenter Is HomeModePresenter Then CType(Presenter, HomeModePresenter).UpdateAvailableModes()
                                        End Sub, "Update active modes")
            End If
        End Sub

        ''' <summary>
        ''' Called from the throttled subscription; the work is queued so that field updates and
        ''' presenter calls run on the application task queue. Select Case on GetType matches only
        ''' these exact types, not subclasses, and any other feed type only triggers the mode
        ''' refresh.
        ''' </summary>
        Friend Sub HandleDocumentContextServiceFeed(feed As IFeed)
            Application.EnqueueTask(Sub(token)
                                        Using New SolbeLia.Library.TraceCategory
                                            Trace.WriteLine("Handling feed: " & feed.GetType.ToString)
                                        End Using

                                        Select Case feed.GetType
                                            Case GetType(ActiveDocumentChangedFeed)
                                                With CType(feed, ActiveDocumentChangedFeed)
                                                    _activeDocumentFileName = .FileName
                                                    _activeDocumentType = .DocumentType
                                                End With
                                            Case GetType(NoActiveDocumentFeed)
                                                _activeDocumentFileName = String.Empty
                                                _activeDocumentType = Nothing
                                        End Select

                                        ' Update available modes only when there is a presenter.
                                        If Presenter IsNot Nothing Then CType(Presenter, HomeModePresenter).UpdateAvailableModes()

                                    End Sub, "Update home mode state")
        End Sub

        Public ReadOnly Property ActiveDocumentFileName() As String
            Get
                Return _activeDocumentFileName
            End Get
        End Property

        Public ReadOnly Property ActiveDocumentType() As DocumentType?
            Get
                Return _activeDocumentType
            End Get
        End Property
        ''' <summary>
        ''' All activation work for this override is done in DoActivate.
        ''' </summary>
        Public Overrides Sub Activate()
            DoActivate()
        End Sub

        ''' <summary>
        ''' Disposes the usage state, drops the license reference together with its event handler,
        ''' and ends the feed subscription before base termination.
        ''' </summary>
        Public Overrides Sub Terminate()
            _state.Dispose()
            _license = Nothing
            If _documentContextServiceSubscription IsNot Nothing Then
                _documentContextServiceSubscription.Dispose()
                _documentContextServiceSubscription = Nothing
            End If
            MyBase.Terminate()
        End Sub

        Public Overrides Sub NotifyProfileLoaded()
            MyBase.NotifyProfileLoaded()
            ' Only a HomeModePresenter is told about the loaded profile; any other presenter is
            ' skipped.
            If TypeOf Presenter Is HomeModePresenter Then CType(Presenter, HomeModePresenter).OnProfileLoaded()
        End Sub

        ''' <summary>
        ''' Every reference is checked again because the event can arrive during or after
        ''' termination. The notice is held back during a security check, since DoActivate shows a
        ''' wait message then.
        ''' </summary>
        Private Sub _license_IsValidChanged(sender As Object, e As EventArgs) Handles _license.IsValidChanged
            If Not Me.IsDisposed AndAlso _license IsNot Nothing AndAlso Not _license.IsValid AndAlso Application IsNot Nothing AndAlso Not Application.IsCheckingSecurity Then
                Dim pres = Application.Presenter
                If pres IsNot Nothing AndAlso pres.Notifications IsNot Nothing Then
                    pres.Notifications.Notify("License is not valid. Please activate license to continue using ObveVik.", Nothing)
                End If
            End If
        End Sub


        Public ReadOnly Property UserInterface As IUserInterface
            Get
                Return _userInterface
            End Get
        End Property

        ''' <summary>
        ''' An Async Sub, so the queued task that calls it returns at the first Await and the load
        ''' finishes later; failures surface only through the Catch blocks below. An empty path or a
        ''' missing file does nothing.
        ''' </summary>
        Private Async Sub LoadProfile(path As String)
            If Not String.IsNullOrEmpty(path) AndAlso IO.File.Exists(path) Then
                ' The version is read before the load attempt, inside the Try, so the
                ' UnknownDocumentException handler can compare it with the assembly version.
                Dim documentVersion As Version = Nothing
                ' The translator is fetched before the Try, so the Catch blocks can use it for
                ' their messages.
                Dim translator = Application.GetService(Of ITranslationProvider)()

                ' Wrap whole cw mode creation to handle error.
                Try
                    documentVersion = Profile.GetProfileVersion(path)
                    Await Application.ActivateProfileAsync(path, False)

                Catch ex As UnknownDocumentException
                    ' Worked case: a profile version of 5.2 against an assembly file version of
                    ' 5.1 gives an information message about a newer profile; an equal or older
                    ' profile version gives an error listing validation messages.
                    Dim assemblyVersion = New Version(FileVersionInfo.GetVersionInfo(Me.GetType.Assembly.Location).FileVersion)
                    Dim messageBuilder = New Text.StringBuilder
                    Dim imageIcon As MessageBoxImage
                    If documentVersion > assemblyVersion Then
                        imageIcon = MessageBoxImage.Information
                        messageBuilder.AppendFormat(translator.Translate("Exceptions.ProfileCreatedOnNewerVersion.Message"), documentVersion)
                    Else
                        imageIcon = MessageBoxImage.Error
                        messageBuilder.AppendFormat(translator.Translate("Exceptions.UnknownDocumentException.Message"), ex.Message)
                        messageBuilder.AppendLine()
                        messageBuilder.AppendLine("Validation errors:")
                        ' Only the messages of the first entry in ex.Errors are appended, each
                        ' followed by a blank line; with no entries, only the header line appears.
                        If ex.Errors.Count > 0 Then
                            Dim messages = ex.Errors.First.Value
                            For Each message In messages
                                messageBuilder.AppendLine(message)
                                messageBuilder.AppendLine()
                            Next
                        End If
                    End If

                    Dim caption = translator.Translate("Exceptions.UnknownDocumentException.Header")

                    Trace.TraceError("{0}", messageBuilder.ToString, Me.GetType.Name)
                    MessageBox.Show(messageBuilder.ToString, caption, MessageBoxButton.OK, imageIcon)

                Catch ex As IO.FileNotFoundException
                    Trace.TraceError("Failed to load profile: {0}: {1}", ex.Message, ex.FileName, Me.GetType.Name)
                    MessageBox.Show("Failed to load profile: " & ex.Message & ": " & ex.FileName)
                Catch ex As Exception
                    Dim sb As New Text.StringBuilder
                    sb.AppendLine("Unhandled error occured while loading profile:")
                    sb.AppendLine("You may be trying to load an old development version of ObveVik profile.")
                    sb.AppendLine("Please create a new profile and retry.")
                    sb.AppendLine()
                    sb.AppendLine(ex.ToString)
                    Trace.TraceError("{0}", sb.ToString, Me.GetType.Name)
                    MessageBox.Show(ex.Message)
                End Try
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Placeholder descriptor whose values all come from its own type: Key, Name, Description and
    ''' ToolTip return the short type name, IconResourceKey the full type name, and ModeType the
    ''' descriptor's own type rather than a mode class. Description and ToolTip are Private yet
    ''' still reachable through the interface.
    ''' </summary>
    Public Class NoModesDesriptor
        Implements IApplicationModeDescriptor

        Public ReadOnly Property Key As String Implements IApplicationModeDescriptor.Key
            Get
                Return Me.GetType.Name
            End Get
        End Property

        Public ReadOnly Property ModeType As Type Implements IApplicationModeDescriptor.ModeType
            Get
                Return Me.GetType
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IApplicationModeDescriptor.Name
            Get
                Return Me.GetType.Name
            End Get
        End Property

        Public ReadOnly Property IconResourceKey As String Implements IApplicationModeDescriptor.IconResourceKey
            Get
                Return Me.GetType.FullName
            End Get
        End Property

        Public ReadOnly Property ModeAttribute As Interfaces.Application.ModeAttribute Implements IApplicationModeDescriptor.ModeAttribute
            Get
                ' Returns a new default-constructed attribute on every call, so two reads never
                ' give the same instance.
                Return New Interfaces.Application.ModeAttribute
            End Get
        End Property

        Private ReadOnly Property Description As String Implements IApplicationModeDescriptor.Description
            Get
                Return Me.GetType.Name
            End Get
        End Property

        Private ReadOnly Property ToolTip As String Implements IApplicationModeDescriptor.ToolTip
            Get
                Return Me.GetType.Name
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Gives AvailableModePresenter a new NoModesDesriptor, so the entry shows the placeholder's
    ''' type-derived name and key.
    ''' </summary>
    Public Class NoModesAvailablePresenter
        Inherits AvailableModePresenter

        Public Sub New(app As IApplication)
            MyBase.New(app, New NoModesDesriptor)
        End Sub
    End Class

End Namespace
