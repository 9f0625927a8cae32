Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        Private Const RegistryKeyName As String = "Software\GarneRia Software\ObveVik 6"
        Private Const OnlineHelpAddress As String = "https://help.vendor.example/cw/index.html?"

        Private _profile As New Profile()
        Private _activeDocument As IDocument
        Private _previousMode As IApplicationModeDescriptor
        Private _isCheckingSecurity As Boolean
        Private ReadOnly _globalCache As New ObveVik.GlobalCache()
        Private ReadOnly _applicationInitialized As New ManualResetEvent(False)

        ''' <summary>
        ''' Created by the host (the add-in or a console host) with itself as the host.
        ''' </summary>
        Public Sub New(host As IApplicationHost)
            MyBase.New(host)
        End Sub

        Protected Overrides Function CreatePresenter() As IApplicationPresenter
            Return New ApplicationPresenter(Me)
        End Function

        ''' <summary>
        ''' Hosted by the CAD system, ObveVik shows itself in a task pane of the host.
        ''' </summary>
        Protected Overrides Function CreateMainUserInterface() As IUserInterface
            Dim factory = GetService(Of IUserInterfaceFactory)()
            If factory Is Nothing Then Return Nothing
            Dim ui = factory.CreateUserInterface(UserInterfaceType.TaskPane)
            If Presenter IsNot Nothing Then ui.View = Presenter.CreateView()
            ui.Initialize()
            Return ui
        End Function

        ''' <summary>
        ''' The UI strings, shipped beside the application.
        ''' </summary>
        Public Overrides ReadOnly Property StringResourcePath As String
            Get
                Return "Resources\ObveVikStrings.xml"
            End Get
        End Property

        ''' <summary>
        ''' ObveVik is licensed, and its settings keep its activation, under this assembly's product name.
        ''' </summary>
        Protected Overrides ReadOnly Property AssemblyInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
            Get
                Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(GetType(Application).Assembly)
            End Get
        End Property

        ''' <summary>
        ''' The online help when the settings ask for it (the default), else the help file beside the application.
        ''' </summary>
        Public Overrides ReadOnly Property HelpFileName As String
            Get
                If Settings IsNot Nothing AndAlso Settings.UseOnlineHelp Then Return OnlineHelpAddress
                Return Path.Combine(Path.GetDirectoryName(Me.GetType().Assembly.Location), "Documentation\ObveVik.chm")
            End Get
        End Property

        ''' <summary>
        ''' The ObveVik settings, kept under HKCU\Software\GarneRia Software\ObveVik 6.
        ''' </summary>
        Public Overrides Function CreateSettings() As IApplicationSettings
            Dim settings As New RegistrySettings With {.RegistryKeyName = RegistryKeyName}
            settings.ReadFromRegistry()
            Return settings
        End Function

        ''' <summary>
        ''' The extensions enabled under HKCU\Software\GarneRia Software\ObveVik 6\Extensions, as the
        ''' Profile Editor reads them.
        ''' </summary>
        Public Overrides ReadOnly Property ExtensionRegistryKey As String
            Get
                Return RegistryKeyName & "\Extensions"
            End Get
        End Property

        ''' <summary>
        ''' Also registers the host's document contexts in the program's container, where the modes of
        ''' the modes assembly (copy, export) read them through EnterpriseLibraryContainer.Current.
        ''' </summary>
        Public Overrides Sub InitializeServices()
            MyBase.InitializeServices()
            Dim contexts = GetService(Of IDocumentContextService)()
            If contexts IsNot Nothing Then Global.Microsoft.Practices.Unity.UnityContainerExtensions.RegisterInstance(EnterpriseLibrary.Unity.CurrentContainer, contexts)
        End Sub

        Public Shadows ReadOnly Property Presenter As ApplicationPresenter
            Get
                Return TryCast(MyBase.Presenter, ApplicationPresenter)
            End Get
        End Property

        Public Shadows ReadOnly Property Settings As RegistrySettings
            Get
                Return TryCast(MyBase.Settings, RegistrySettings)
            End Get
        End Property

        Public ReadOnly Property ApplicationSettings As RegistrySettings
            Get
                Return Settings
            End Get
        End Property

        ''' <summary>
        ''' The active profile; a new, unsaved one until one is activated.
        ''' </summary>
        Public ReadOnly Property Profile As Profile
            Get
                Return _profile
            End Get
        End Property

        ''' <summary>
        ''' Cache of the values that belong to no document.
        ''' </summary>
        Public ReadOnly Property GlobalCache As Cache
            Get
                Return _globalCache
            End Get
        End Property

        ''' <summary>
        ''' Document references shared by the modes; Nothing lets each mode keep its own.
        ''' </summary>
        Public Property DocumentReferences As DocumentReferenceDictionary

        ''' <summary>
        ''' The parameters the program was started with that the sequencer did not use itself.
        ''' </summary>
        Public Property CommandLineArguments As IDictionary(Of String, Object)

        Public Property ShowWelcomeScreen As Boolean

        Public Property WelcomeScreenWasClosed As Boolean

        ''' <summary>
        ''' Set once InitializeApplication has run.
        ''' </summary>
        Public ReadOnly Property ApplicationInitialized As ManualResetEvent
            Get
                Return _applicationInitialized
            End Get
        End Property

        ''' <summary>
        ''' The mode that was active before the current one.
        ''' </summary>
        Public ReadOnly Property PreviousMode As IApplicationModeDescriptor
            Get
                Return _previousMode
            End Get
        End Property

        ''' <summary>
        ''' True while the licence is being refreshed.
        ''' </summary>
        Public ReadOnly Property IsCheckingSecurity As Boolean
            Get
                Return _isCheckingSecurity
            End Get
        End Property

        ''' <summary>
        ''' The document the application opened itself (OpenDocument); Nothing when the modes follow
        ''' the CAD system's active document.
        ''' </summary>
        Public ReadOnly Property ActiveDocument As IDocument
            Get
                Return _activeDocument
            End Get
        End Property

        Public Overrides Sub InitializeApplication()
            MyBase.InitializeApplication()
            _applicationInitialized.Set()
        End Sub

        Public Overrides Function RefreshLicense() As Boolean
            _isCheckingSecurity = True
            Try
                Return MyBase.RefreshLicense()
            Finally
                _isCheckingSecurity = False
            End Try
        End Function

        Protected Overrides Sub OnPropertyChanging(propertyName As String)
            If propertyName = NameOf(ActiveMode) AndAlso ActiveMode IsNot Nothing Then
                _previousMode = New ApplicationModeDescriptor(Me, ActiveMode.GetType())
            End If
            MyBase.OnPropertyChanging(propertyName)
        End Sub

        ''' <summary>
        ''' Loads the profile file and makes it the active profile, then returns to the home mode.
        ''' A file that is no known profile version throws UnknownDocumentException.
        ''' </summary>
        Public Overloads Sub ActivateProfile(profileName As String, synchronizeCache As Boolean, activateHome As Boolean)
            Dim loaded As New Profile()
            loaded.Load(profileName)

            OnPropertyChanging("Profile")
            _profile = loaded
            If Settings IsNot Nothing Then Settings.ActiveProfile = profileName
            OnPropertyChanged("Profile")

            If synchronizeCache Then
                Me.SynchronizeCache(True)
            End If
            If activateHome Then
                ActivateHomeMode()
            End If
        End Sub

        Public Function ActivateProfileAsync(profileName As String, synchronizeCache As Boolean) As System.Threading.Tasks.Task
            Return System.Threading.Tasks.Task.Run(Sub() ActivateProfile(profileName, synchronizeCache, False))
        End Function

        ''' <summary>
        ''' Synchronizes the profile's lists of the given synchronization modes into the local cache.
        ''' </summary>
        Public Overloads Sub SynchronizeCache(cancel As CancellationToken, modes As ListSynchronizationMode)
            If _profile Is Nothing OrElse _profile.Root Is Nothing OrElse _profile.Root.Lists Is Nothing Then Return
            Dim progress = If(Presenter Is Nothing, Nothing, Presenter.ProgressPresenter)
            If progress IsNot Nothing Then
                progress.StartProgress()
                progress.Message = "Synchronizing lists"
            End If
            Try
                _profile.Root.Lists.Synchronize(cancel, Me, Nothing, Nothing, modes)
            Finally
                If progress IsNot Nothing Then progress.EndProgress()
            End Try
        End Sub

        Public Function SynchronizeCacheAsync(cancel As CancellationToken, modes As ListSynchronizationMode) As System.Threading.Tasks.Task
            Return System.Threading.Tasks.Task.Run(Sub() SynchronizeCache(cancel, modes), cancel)
        End Function

        ''' <summary>
        ''' Shows the properties mode of the given section; completed runs once the mode has read its
        ''' document.
        ''' </summary>
        Public Sub ActivatePropertiesMode(section As PropertiesModeSection, completed As TaskDelegate)
            ActivateMode(New ApplicationModeDescriptor(Me, GetType(PropertiesMode)), New Object() {section})
            If completed IsNot Nothing Then
                EnqueueTask(completed, "Properties mode activated")
            End If
        End Sub

        ''' <summary>
        ''' Activates the mode with the profile section it shows (a properties mode, for instance).
        ''' </summary>
        Public Overloads Sub ActivateMode(descriptor As IApplicationModeDescriptor, section As ProfileSection)
            ActivateMode(descriptor, New Object() {section})
        End Sub

        ''' <summary>
        ''' Logs the message as verbose and passes it to the observers of the application.
        ''' </summary>
        Public Sub SubmitVerbose(source As Object, message As String, ParamArray args() As Object)
            Dim text = If(args Is Nothing OrElse args.Length = 0, message, String.Format(message, args))
            LogVerbose(text)
            SubmitFeed(New Library.FeedBase(text, source, TraceLevel.Verbose))
        End Sub

        ''' <summary>
        ''' Opens the document through the document context service (a console host, which has no
        ''' CAD session, reads it through the Document Manager) and makes it the active document of
        ''' the application and the active mode.
        ''' </summary>
        Public Sub OpenDocument(fileName As String)
            Dim service = GetService(Of IDocumentContextService)()
            If service Is Nothing Then Return
            Dim document = If(Host?.HostType = ApplicationHostType.Console, service.GetDocument(fileName)?.Read(CancellationToken.None), service.OpenDocument(fileName))

            Dim former = _activeDocument
            OnPropertyChanging(NameOf(ActiveDocument))
            _activeDocument = document
            OnPropertyChanged(NameOf(ActiveDocument))

            Dim mode = TryCast(ActiveMode, ModeBase)
            If mode IsNot Nothing Then mode.UpdateActiveDocument(CancellationToken.None)
            ' The application owns the document it replaces; the modes release only what they loaded.
            If former IsNot Nothing AndAlso former IsNot document Then former.Dispose()
        End Sub

        Public Sub DisableDocumentEvents()
            IgnoreDocumentEvents = True
            Dim service = GetService(Of IDocumentContextService)()
            If service IsNot Nothing Then service.DisableEvents()
        End Sub

        Public Sub EnableDocumentEvents()
            IgnoreDocumentEvents = False
            Dim service = GetService(Of IDocumentContextService)()
            If service IsNot Nothing Then service.EnableEvents()
        End Sub

        ''' <summary>
        ''' Turns the document events on again after a workflow that turned them off ended.
        ''' </summary>
        Public Sub ResetDocumentEvents()
            EnableDocumentEvents()
        End Sub

        ''' <summary>
        ''' Applies the theme of the settings to the views created from now on.
        ''' </summary>
        Public Sub UpdateTheme()
            Dim viewFactory = GetService(Of IViewFactory)()
            If viewFactory IsNot Nothing AndAlso Settings IsNot Nothing Then viewFactory.Initialize(Settings.Theme)
        End Sub

        ''' <summary>
        ''' A window listing the queued tasks.
        ''' </summary>
        Public Function CreateTaskWindow() As IUserInterface
            Return CreateWindow(New TaskWindowPresenter(Me))
        End Function

        Public Sub ShowDiagnosticsWindow()
            Dim window = CreateWindow(New DiagnosticsViewPresenter(Me))
            If window IsNot Nothing Then window.Show()
        End Sub

        Private Function CreateWindow(presenter As Library.PresenterBase) As IUserInterface
            Dim factory = GetService(Of IUserInterfaceFactory)()
            If factory Is Nothing Then Return Nothing
            Dim window = factory.CreateUserInterface(UserInterfaceType.Window)
            window.View = presenter.CreateView()
            Return window
        End Function

        ''' <summary>
        ''' Set by the host: shows the CAD system's save-as dialog for the active document.
        ''' </summary>
        Public Property ShowSaveDocumentAsDialog As Action

        ''' <summary>
        ''' Set by the host: shows the save-as dialog with the file name generated from the profile.
        ''' </summary>
        Public Property ShowDocumentSaveAsDialog As Action

        ''' <summary>
        ''' Set by the host: whether there is a document to save as.
        ''' </summary>
        Public Property CanSaveAsDocument As Func(Of Boolean)

        ''' <summary>
        ''' Saves the active document under a new generated number. From a command, the profile's
        ''' save-as mode is activated first, which then shows the dialog.
        ''' </summary>
        Public Sub ShowSaveDocumentAsDialogWithNewNumber(activateSaveAsMode As Boolean)
            If activateSaveAsMode AndAlso _profile IsNot Nothing AndAlso _profile.Root IsNot Nothing Then
                Dim section = _profile.Root.FindChildren(Of SaveAsModeSection)().FirstOrDefault()
                If section IsNot Nothing Then
                    ActivateMode(New ApplicationModeDescriptor(Me, GetType(SaveAsMode)), New Object() {section})
                    Return
                End If
            End If
            If ShowDocumentSaveAsDialog IsNot Nothing AndAlso (CanSaveAsDocument Is Nothing OrElse CanSaveAsDocument.Invoke()) Then
                ShowDocumentSaveAsDialog.Invoke()
            End If
        End Sub

        ''' <summary>
        ''' Opens the active profile in the profile editor.
        ''' </summary>
        Public Sub EditProfile()
            LaunchProfileEditor(If(_profile Is Nothing, Nothing, _profile.FullPath))
        End Sub

        ''' <summary>
        ''' Starts ProfileEditor.exe from the program's folder with the profile file.
        ''' </summary>
        Public Sub LaunchProfileEditor(profileFileName As String)
            Dim editor = Path.Combine(Path.GetDirectoryName(Me.GetType().Assembly.Location), "ProfileEditor.exe")
            Dim arguments = If(String.IsNullOrEmpty(profileFileName), String.Empty, """" & profileFileName & """")
            Process.Start(editor, arguments)
        End Sub

    End Class

End Namespace
