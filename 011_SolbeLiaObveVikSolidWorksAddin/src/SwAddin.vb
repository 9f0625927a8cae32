' Runs the add-in inside SolidWorks. On start-up it builds the application object, its services
' and the view and mode factories, and on shutdown it tears them down again in a set order. Each
' menu, mode, custom-command and user-defined-mode callback forwards its own name as a key, either
' to InvokeCommand or to the command manager's state lookup. A throttled document-context feed and
' the host's command pre-notification drive mode changes, which mostly means a return to home
' mode. For the save-as path, a flag set before the host's save-as command runs makes the
' pre-notify handler generate a file name and store it as a save-as definition. It then starts a
' background thread that finds the save-as dialog's edit box by window class path and writes the
' name and directory into it.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swcommands
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices
Imports SolidWorksTools
Imports System.Reflection
Imports System.IO
Imports SolbeLia.SolidWorks.AddIn
Imports System.Threading
Imports SolbeLia.ObveVik.Services
Imports SolbeLia.Library.Application
Imports SolbeLia.Library
Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik.Application
Imports SolbeLia.Wpf
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports System.Text
''' <summary>
''' Concrete class for the add-in
''' </summary>
<CLSCompliant(False)>
<Guid("AF2B721A-8CFC-4C3E-B861-6ED0A083CDF6"),
ComVisible(True), SwAddinAttribute(Description:="Custom property management add-in for SolidWorks",
                                   Title:="ObveVik 6", LoadAtStartup:=True)>
Partial Public Class SwAddin
    Inherits AddinBase
#Region "Not migrated"
    ''' <summary>
    ''' Created in InitializeServices from the host and the application, disposed in
    ''' TerminateServices, and asked last by GetService when nothing else supplies a service.
    ''' </summary>
    Private _services As Services
    ''' <summary>
    ''' Subscription to the throttled document-context feed. It is disposed first in
    ''' TerminateServices so that no feed reaches HandleDocumentContextServiceFeed while services
    ''' are being torn down.
    ''' </summary>
    Private _documentContextServiceSubscription As IDisposable
    ''' <summary>
    ''' Built and initialised in InitializeServices, cleared in TerminateServices, and also handed
    ''' out by GetService to callers asking for a type it is assignable to.
    ''' </summary>
    Private _viewFactory As ViewFactory
    ''' <summary>
    ''' Mode factory created in InitializeServices; like the view factory, GetService offers it when
    ''' the requested type is assignable from it.
    ''' </summary>
    Private _modeFactory As SolbeLia.Library.Application.ModeFactory
    ''' <summary>
    ''' Set to True only by the ShowDocumentSaveAsDialog delegate, just before it runs the save-as
    ''' command. OnCommandOpened reads it and resets it at its end, so it arms the next pre-notified
    ''' command. The ignore-events return and the early-return command case skip the reset and leave
    ''' the flag as it was.
    ''' </summary>
    Private _renameOnSaveAs As Boolean = False
    Private _feedSubscription As IDisposable
    Private _state As IDisposable
    ''' <summary>
    ''' GetService offers it only when it is not Nothing, in the same assignability check as the two
    ''' factories.
    ''' </summary>
    Private _diagnosticsService As SolbeLia.Library.DiagnosticsService
    ''' <summary>
    ''' Outcome of one attempt to fill the save-as dialog. The retry thread in
    ''' TryPutFilenameToSaveAsDialog acts on each value: Success stops, DialogNotFound uses up one
    ''' try, WarningDialogFound restarts the count, and GeneratedFileNameWasEmpty clears the save-as
    ''' definitions and gives up.
    ''' </summary>
    Friend Enum SaveAsDialogResult As Integer
        DialogNotFound = 0
        WarningDialogFound = 1
        GeneratedFileNameWasEmpty = 2
        Success = 3
    End Enum

#Region "Mode and menu entry points"
    ''' <summary>
    ''' Each entry point passes a string equal to its own method name to InvokeCommand. The matching
    ''' Enable function uses the same stem ending in _Enable, so a rename has to change the method
    ''' and its string together.
    ''' </summary>
    Public Overridable Sub Modes_HomeMode_Invoke()
        InvokeCommand("Modes_HomeMode_Invoke")
    End Sub

    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Invoke()
        InvokeCommand("MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Invoke")
    End Sub

    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Invoke()
        InvokeCommand("MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Invoke")
    End Sub

    Public Overridable Sub Modes_ActivationMode_Invoke()
        InvokeCommand("Modes_ActivationMode_Invoke")
    End Sub

    Public Overridable Sub Modes_OptionsMode_Invoke()
        InvokeCommand("Modes_OptionsMode_Invoke")
    End Sub

    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_ShowAboutDialogCommand_Invoke()
        InvokeCommand("MainUserInterface_SolidWorksAddinMenu_ShowAboutDialogCommand_Invoke")
    End Sub

    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Invoke()
        InvokeCommand("MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Invoke")
    End Sub

    Public Overridable Sub MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke()
        InvokeCommand("MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke")
    End Sub

    Public Overridable Sub MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke()
        InvokeCommand("MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke")
    End Sub

    ''' <summary>
    ''' While CommandManager is Nothing this returns 0; otherwise it returns the state the command
    ''' manager keeps under this function's name. The other Enable functions in this region follow
    ''' the same pattern.
    ''' </summary>
    Public Overridable Function Modes_HomeMode_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("Modes_HomeMode_Enable")
        End If
    End Function

    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Enable")
        End If
    End Function

    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Enable")
        End If
    End Function

    Public Overridable Function Modes_ActivationMode_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("Modes_ActivationMode_Enable")
        End If
    End Function

    Public Overridable Function Modes_OptionsMode_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("Modes_OptionsMode_Enable")
        End If
    End Function

    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_ShowAboutDialogCommand_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_ShowAboutDialogCommand_Enable")
        End If
    End Function

    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Enable")
        End If
    End Function

    Public Overridable Function MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable")
        End If
    End Function

    Public Overridable Function MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable() As Integer
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState("MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable")
        End If
    End Function
#End Region

    ''' <summary>
    ''' Override of base method, to return the icon of a command.
    ''' </summary>
    ''' <param name="command"></param>
    ''' <param name="size"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetCommandIcon(ByVal command As ICommandPresenter, ByVal size As Integer) As SolbeLia.Library.IconDefinition
        Dim key As String

        ' Properties-mode items supply their key through ActivatePropertiesModeItem's own
        ' IconResourceKey; every other presenter uses the ICommandPresenter key.
        Dim propertiesModeItem As ActivatePropertiesModeItem = TryCast(command, ActivatePropertiesModeItem)
        If propertiesModeItem Is Nothing Then
            key = command.IconResourceKey
        Else
            key = propertiesModeItem.IconResourceKey
        End If

        ' Assemble icon filename                    
        Dim fileName = If(String.IsNullOrEmpty(Application.Settings.Theme) Or Application.Settings.Theme = "Classic",
             String.Format("{0}.{1}x{1}.png", key, size),
             String.Format("{0}.{1}x{1}.{2}.png", key, size, Application.Settings.Theme))

        ' With key "Save" and size 16, an empty or "Classic" theme gives "Save.16x16.png" and a
        ' theme "Dark" gives "Save.16x16.Dark.png". The resource is written to a temporary file,
        ' and if no path comes back the method returns Nothing instead of an icon definition.
        Dim path = BitmapHandler.CreateTemporaryFileFromResourceBitmap(fileName)
        ' create icon definition for file name                       
        Return If(Not String.IsNullOrEmpty(path),
                  New SolbeLia.Library.IconDefinition With {.Path = path, .OriginalFileName = fileName},
                  Nothing)
    End Function
    ''' <summary>
    ''' Shows a message box for the exception. The translation key is "Exceptions." plus the
    ''' exception's full type name, so an InvalidOperationException looks up
    ''' "Exceptions.System.InvalidOperationException", with ex.Message passed as the second
    ''' argument. If there is no translator, or the translation is empty, the full ex.ToString text
    ''' is shown instead.
    ''' </summary>
    Protected Overrides Sub HandleException(ByVal ex As System.Exception)
        Dim message = String.Empty
        Dim translator As ITranslationProvider = Nothing
        ' A failure to get the translator is only traced, so the original exception is still
        ' reported below.
        Try
            translator = GetService(Of ITranslationProvider)()
        Catch classicEx As Exception
            Trace.TraceError("Could not get translation provider.")
            Trace.WriteLine(classicEx)
        End Try
        If Not translator Is Nothing Then
            message = translator.Translate(String.Format("Exceptions.{0}", ex.GetType.FullName), ex.Message)

        End If
        If String.IsNullOrEmpty(message) Then
            MsgBox(ex.ToString)
        Else
            MsgBox(message)
        End If
    End Sub

    ''' <summary>
    ''' Inintialize services, command manager. The main UI will be initialized on the base class by InitializeUI
    ''' The view factory instance will be set here too.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeServices()
        ' The base services are set up first, so the GetService calls further down can already
        ' find them.
        MyBase.InitializeServices()

        _services = New Services(Me.SolidWorks, Me.Application)
        ' ObveVik 6 views are placed in namespace {Assembly}.AddIn. To load general views pass "AddIn" to the view factory constructor
        _viewFactory = New ViewFactory(GetType(SwAddin).Assembly, "AddIn")
        ' The theme comes from freshly created settings rather than from Application.Settings.
        _viewFactory.Initialize(Application.CreateSettings().Theme)
        ' Modes are discovered through ModeAssemblyAttribute and initialised under the same
        ' "AddIn" namespace as the views.
        _modeFactory = New CallingAssemblyModeFactory(Me.Application, GetType(ModeAssemblyAttribute))
        _modeFactory.Initialize("AddIn")

        Dim documentContextService = GetService(Of IDocumentContextService)()
        If Not documentContextService Is Nothing Then
            ' Throttle delivers a feed only after 100 ms without a newer one. Three feeds 30 ms
            ' apart therefore yield just the third, 100 ms after it arrives. ObserveOnDispatcher
            ' moves delivery onto the dispatcher thread, where the handler touches Application and
            ' the active mode.
            _documentContextServiceSubscription = documentContextService.Throttle(TimeSpan.FromMilliseconds(100)).ObserveOnDispatcher().Subscribe(AddressOf HandleDocumentContextServiceFeed)
        End If
        ' Hooks the host's command pre-notification; TerminateServices removes the same handler
        ' before the base class tears down.
        AddHandler SolidWorks.CommandOpenPreNotify, AddressOf OnCommandOpened
    End Sub

    ''' <summary>
    ''' Completes termination of services, command manager and protected settings. The main UI will be terminated on the base class by TerminateUI()
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub TerminateServices()
        ' The feed is stopped and the host event unhooked before MyBase.TerminateServices, so
        ' neither callback can run against services that are being released.
        If Not _documentContextServiceSubscription Is Nothing Then
            _documentContextServiceSubscription.Dispose()
            _documentContextServiceSubscription = Nothing
        End If
        RemoveHandler SolidWorks.CommandOpenPreNotify, AddressOf OnCommandOpened
        MyBase.TerminateServices()

        ' _services is disposed after the base teardown and before the license manager. The
        ' factories are cleared last, so GetService stops returning them.
        _services.Dispose()
        TerminateLicenseManager()
        _viewFactory = Nothing
        _modeFactory = Nothing
    End Sub

    ''' <summary>
    ''' Try get service, otherwise fall back to SwAddin-specific services
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetService(Of T As Class)() As T
        ' Lookup order is: the base class, then the license manager when ILicenseManager is
        ' requested, then the mode factory, view factory and diagnostics service by assignability,
        ' and finally _services. For example, asking for ViewFactory when the base has none
        ' returns _viewFactory. The result is Nothing when every step fails and _services has not
        ' been created.
        Dim service As T = MyBase.GetService(Of T)()
        If service Is Nothing AndAlso GetType(T) Is GetType(Interfaces.Security.ILicenseManager) Then Return CType(GetLicenseManager(), T)
        If service Is Nothing Then
            ' Entries that are Nothing are skipped, and the first one whose runtime type can be
            ' assigned to T is returned.
            For Each s In {_modeFactory, _viewFactory, _diagnosticsService}
                If Not s Is Nothing AndAlso GetType(T).IsAssignableFrom(s.GetType) Then
                    Return CType(s, T)
                End If
            Next
            If _services Is Nothing Then
                Return Nothing
            Else
                service = _services.GetService(Of T)()
            End If
        End If
        Return service
    End Function

    Protected Overrides Function CreateApplication() As IApplication
        ' Both save-as delegates run the same host command on the active document, and both do
        ' nothing when no document is active. Only ShowDocumentSaveAsDialog arms _renameOnSaveAs
        ' and registers a handler that returns to home mode when the save is cancelled.
        Return New Application(Me) With {
            .ShowSaveDocumentAsDialog = Sub()
                                            Dim doc As ModelDoc2 = SolidWorks.ActiveDoc
                                            If doc IsNot Nothing Then
                                                doc.Extension.RunCommand(620, "ObveVik Activity: Save As...")
                                            End If
                                        End Sub,
            .ShowDocumentSaveAsDialog = Sub()
                                            Dim doc As ModelDoc2 = SolidWorks.ActiveDoc
                                            If Not doc Is Nothing Then
                                                ' The handler subscribes to the document's save
                                                ' events. On cancel it enqueues a return to home
                                                ' mode; on a completed save it drops the callback
                                                ' without calling it.
                                                Dim ppn As New PostSaveAsNotifyHandler(doc, Sub()
                                                                                                Application.EnqueueTask(Sub()
                                                                                                                            Application.ActivateHomeMode()
                                                                                                                        End Sub, "Return to home mode ", Nothing, Nothing, False, False)
                                                                                            End Sub)
                                                ' The flag is set before RunCommand, because
                                                ' OnCommandOpened reads it when the host
                                                ' pre-notifies this command.
                                                _renameOnSaveAs = True
                                                doc.Extension.RunCommand(620, "obvevik: save as...")
                                            End If
                                        End Sub,
            .CanSaveAsDocument = Function() SolidWorks.ActiveDoc IsNot Nothing
        }
    End Function

    ''' <summary>
    ''' This ID must not be changed for a particular release!
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetCommandManagerBaseId() As Integer
        Return 350
    End Function

    ''' <summary>
    ''' Get the maximum version the add-in should load into
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetSolidWorksMaximumSupportedVersion() As System.Version
        ' A minor of Integer.MaxValue makes every 34.x release the upper bound, so together with
        ' the minimum this accepts major versions 19 through 34 with any minor.
        Return New Version(34, Integer.MaxValue)
    End Function
    ''' <summary>
    ''' Get the minimum version the add-in should load into
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function GetSolidWorksMinimumSupportedVersion() As System.Version
        Return New Version(19, 0)
    End Function

    ''' <summary>
    ''' Initialize the "global menus" (File and Help commands).
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub InitializeCommandManager()
        ' The base call creates CommandManager, which must exist before the Help menu is added to
        ' it.
        MyBase.InitializeCommandManager()

        CommandManager.AddGlobalMenu(Application.Presenter.HelpMenu)
        ' This handler stays subscribed until TerminateCommandManager removes it.
        AddHandler Application.PropertyChanged, AddressOf OnApplicationPropertyChanged
    End Sub

    Protected Overrides Sub TerminateCommandManager()
        ' The guard skips the unhook when the application object was never created.
        If Application IsNot Nothing Then RemoveHandler Application.PropertyChanged, AddressOf OnApplicationPropertyChanged
        MyBase.TerminateCommandManager()
    End Sub

    Protected Overrides Function SolidWorks_DestroyNotify() As Integer
        ' On host shutdown the queue is first given an empty cancellable task, then every task is
        ' cancelled. DoEvents pumps pending messages so that the cancellations can run before the
        ' application is told the host is gone and the base class finishes.
        Application.CancelAndEnqueueTask(Sub(token)
                                         End Sub, "Cancel all tasks", Sub()
                                                                      End Sub, Nothing)

        Application.CancelAllTasks()
        ApplicationBase.DoEvents()
        Application.NotifyHostTerminated()
        Return MyBase.SolidWorks_DestroyNotify()
    End Function

    Public Overrides Sub OnApplicationTerminating(ByVal app As IApplication)
        MyBase.OnApplicationTerminating(app)
    End Sub

    Public Overrides Sub OnApplicationTerminated()
        MyBase.OnApplicationTerminated()
        ' The usage proxy is terminated only after the base class has finished its own
        ' termination.
        ObveVik.Application.TerminateUsageProxy()
    End Sub
    Private Sub HandleDocumentContextServiceFeed(ByVal feed As IFeed)
        ' Every feed is submitted to the application. Only active-document-changed and
        ' no-active-document feeds additionally queue an update of the active mode, and only when
        ' that mode is a ModeBase.
        Application.SubmitFeed(feed)
        Dim mode = TryCast(Application.ActiveMode, ModeBase)
        If mode IsNot Nothing AndAlso (TypeOf feed Is IActiveDocumentChangedFeed OrElse TypeOf feed Is INoActiveDocumentFeed) Then
            Application.EnqueueTask(AddressOf mode.UpdateActiveDocument, "Update active document")
        End If
    End Sub

    Public Overrides Function CanActivateMode(ByVal descriptor As IApplicationModeDescriptor) As Boolean
        ' With DisableHomeModeEventHandling set, every mode may be activated without further
        ' checks.
        If Application.Settings.DisableHomeModeEventHandling Then
            Return True
        End If

        ' Any descriptor key ending in "SaveAsMode", for example "Modes.SaveAsMode", is refused
        ' while the active document is opened view-only. Everything else is left to the base
        ' class.
        If descriptor.Key.EndsWith("SaveAsMode") Then
            Dim doc As ModelDoc2 = SolidWorks.ActiveDoc
            If Not doc Is Nothing AndAlso doc.IsOpenedViewOnly Then
                Return False
            End If
        End If
        Return MyBase.CanActivateMode(descriptor)
    End Function
    ''' <summary>
    ''' Cast to concrete type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows ReadOnly Property Application As Application
        Get
            ' DirectCast throws InvalidCastException if the base application is not this add-in's
            ' Application type. CreateApplication always builds that type.
            Return DirectCast(MyBase.Application, Application)
        End Get
    End Property

    ''' <summary>
    ''' Activate home mode without effort to store changes.
    ''' </summary>
    ''' <param name="synchronizeLists">True, to synchronize items with designater in active model. Otherwise false.</param>
    ''' <remarks>Activate home mode immediately</remarks>
    Private Sub ReturnToHomeMode(ByVal synchronizeLists As Boolean)
        ' Unlike Application.ActivateHomeMode, which the default command case uses, this switches
        ' immediately; the flag is passed through unchanged.
        Application.ActivateHomeModeImmediately(synchronizeLists)
    End Sub

    ''' <summary>
    ''' Reacts to host commands before they open and always returns 0. While the application ignores
    ''' document events it returns at once, leaving _renameOnSaveAs untouched.
    ''' </summary>
    Private Function OnCommandOpened(ByVal command As Integer, ByVal arg As Integer) As Integer
        Dim methodIdentiifer = String.Concat(MethodBase.GetCurrentMethod.DeclaringType.Name, "::", MethodBase.GetCurrentMethod.Name)
        Trace.WriteLine("Command opened...", methodIdentiifer)
        If Application.IgnoreDocumentEvents Then
            Trace.WriteLine("Ignoring document events. Return.", methodIdentiifer)
            Return 0
        End If

        ' Command ids are compared numerically through the swCommands_e cast.
        Select Case CType(command, swCommands_e)
            Case CType(2, swCommands_e)
                Dim doc As ModelDoc2 = SolidWorks.ActiveDoc
                If doc Is Nothing Then
                    ' '@note User did not complete new document command. Do nothing.
                Else
                    If String.IsNullOrEmpty(doc.GetPathName) Then
                        ' '@note User completed new document command and active document has no file name. Change active mode
                        If TypeOf Application.ActiveMode Is SaveAsMode Then
                            ' Do not leave cleanup mode, when it was automatically entered from saveas mode...
                        Else
                            ReturnToHomeMode(synchronizeLists:=False)
                        End If
                    Else
                        ' A document that has a path goes back to home mode only if its file
                        ' exists on disk and is read-only, and only when SaveAsMode is not active.
                        Dim docFileInfo As New FileInfo(doc.GetPathName)
                        If docFileInfo.Exists AndAlso docFileInfo.IsReadOnly AndAlso Not TypeOf Application.ActiveMode Is SaveAsMode Then
                            ReturnToHomeMode(synchronizeLists:=False)
                        End If
                    End If
                End If
            ' The trace names this the save-as command. Outside SaveAsMode it first returns to
            ' home mode. When armed, the flag is cleared before the dialog filling starts, so a
            ' repeated pre-notify does not start a second thread.
            Case CType(620, swCommands_e)
                Trace.WriteLine("SolidWorks SaveAs Command opened.", methodIdentiifer)
                Trace.WriteLine("Return to home mode...", methodIdentiifer)
                If Not TypeOf Application.ActiveMode Is SaveAsMode Then
                    ReturnToHomeMode(synchronizeLists:=False)
                End If
                Trace.WriteLine(String.Format("Rename on save as flag: {0}", _renameOnSaveAs), methodIdentiifer)
                If _renameOnSaveAs Then
                    _renameOnSaveAs = False
                    TryPutFilenameToSaveAsDialog()
                End If
            ' Returning here skips the reset at the end of the method, so an armed _renameOnSaveAs
            ' survives this command.
            Case CType(1625, swCommands_e)
                Return 0
            Case Else
                ' Any other command leaves PropertiesMode through the queued ActivateHomeMode
                ' rather than the immediate switch.
                If TypeOf Application.ActiveMode Is PropertiesMode Then
                    Dim propertiesMode = DirectCast(Application.ActiveMode, PropertiesMode)

                    ' Activate Home mode
                    Application.ActivateHomeMode()
                End If
        End Select
        ' The reset after every handled command means the armed flag applies to one pre-notified
        ' command only.
        _renameOnSaveAs = False
        Return 0
    End Function

    ''' <summary>
    ''' The file name is generated synchronously on the calling thread before the thread starts, so
    ''' the proposedFileName captured by the thread's lambda is already set when the thread reads
    ''' it. The thread then fills the save-as dialog, which appears only after this pre-notify
    ''' handler has returned.
    ''' </summary>
    Private Sub TryPutFilenameToSaveAsDialog()
        Dim proposedFileName As ObveVik.Activities.FileNameResult = Nothing

        Dim t As New Thread(
            Sub()
                Trace.WriteLine("Try put thread...")
                Try
                    Using New TraceCategory("TryPutFilenameToSaveAsDialog::Thread")
                        Trace.WriteLine("Try put thread 2...")
                        ' The first 500 ms pause gives the host time to show the save-as dialog
                        ' before the first search.
                        Thread.Sleep(500)

                        Try
                            ' With n = 10 and a 500 ms pause after each miss, a dialog that never
                            ' appears is given up after about 5.5 s including the first pause. A
                            ' visible warning dialog sets n back to 10 on every attempt, so the
                            ' thread keeps waiting for as long as the warning stays open.
                            Dim n As Integer = 10
                            While n > 0
                                Trace.WriteLine(String.Format("Try put filename to save as dialog. Try number '{0}'.", n))
                                ' The lambda reads the captured variable at each attempt, not a
                                ' copy taken when the thread was created.
                                Dim result As SaveAsDialogResult = Me.PutFileNameToSaveAsDialog(Function() proposedFileName)
                                Select Case result

                                    Case SaveAsDialogResult.Success
                                        Trace.WriteLine("Putting filename succeeded.")
                                        Return
                                    Case SaveAsDialogResult.DialogNotFound
                                        n -= 1
                                        Trace.WriteLine("Putting filename failed: dialog not found.")
                                    Case SaveAsDialogResult.GeneratedFileNameWasEmpty
                                        Trace.WriteLine("Putting filename failed: filename was empty.")
                                        ' '@note If naming fails, we need to clean the list again!
                                        Application.ClearSaveAsDefinitions()
                                        ' The jump skips the clearing after the loop, because the
                                        ' definitions were cleared just above. It lands inside the
                                        ' Using block, so the trace category is still disposed.
                                        GoTo exitFunction

                                    Case SaveAsDialogResult.WarningDialogFound
                                        Trace.WriteLine("Putting filename failed: warning dialog is visible.")

                                        n = 10
                                End Select
                                Thread.Sleep(500)
                            End While
                            ' We need to clear the list again, otherwise the next documents will get the same new filename!
                            Application.ClearSaveAsDefinitions()
                            Trace.WriteLine("Putting filename failed.")
                        Catch ex As Exception
                            Trace.WriteLine(ex)
                            Trace.WriteLine(ex.Message)
                            ' Failures during the attempts are traced and recorded with the usage
                            ' recorder. The outer catch only traces what escapes the
                            ' trace-category scope.
                            SolbeLia.ObveVik.UsageProxy.ObveVik6.UsageRecorder.RecordException(ex, "Trying to put filename into saveas dialog.")

                        End Try


exitFunction:


                    End Using

                Catch ex As Exception
                    Trace.WriteLine(ex.Message)
                    Trace.WriteLine(ex.StackTrace)
                End Try
            End Sub)

        Using New TraceCategory()
            Trace.WriteLine("Generate file name.")

            ' The token parameter is not read, and the action is invoked once with Nothing.
            Dim getFileNameAction = Sub(ByVal token As System.Threading.CancellationToken)
                                        Using New TraceCategory("TryPutFilenameToSaveAsDialog::getFileNameAction")
                                            ' '@exception cannot get file name for active document
                                            '             Helper process may be blocked, handle problems
                                            '             comparable to activity
                                            '##################################################################
                                            Trace.WriteLine("Generating proposed file name for active document...")
                                            Try
                                                ' An exception leaves proposedFileName as Nothing.
                                                ' The thread then gets no file name, receives
                                                ' GeneratedFileNameWasEmpty once a name box is
                                                ' found, and clears the definitions.
                                                proposedFileName = Application.GenerateSaveAsFilename()
                                            Catch ex As Exception
                                                Trace.WriteLine(ex)
                                            End Try

                                            ' '@note Cannot get file name for active document, abort operation
                                            ' '#########################################################################
                                            If proposedFileName Is Nothing Then
                                                ' Do nothing
                                            Else
                                                Trace.WriteLine(String.Format("Proposed filename: {0}", proposedFileName.FileName))
                                                ' '@note Clear existing SaveAs actions, as their UIControl depend on another file name, when active document is saved
                                                '     Therefor taskwouldn't match any document in some cases. Probably the most severe one is activation of a new document!
                                                Application.ClearSaveAsDefinitions()
                                                If Not String.IsNullOrEmpty(proposedFileName.FileName) Then
                                                    ' '@note Configure new SaveAs mapping. This definition is used to rename the current active
                                                    '       document when SolidWorks fires SaveAs dialog. 
                                                    '       This handler works right before SolidWorks is showing the SaveAs dialog.
                                                    '       Due to possibly changed variable values, the file name might not match the file name in the 
                                                    '       document's summary info. This will be handled by Document-indepedant events. 
                                                    '       Those handlers also handle changes of the doc title by any other mean than SaveAs dialog.
                                                    ' #####################################################################################################
                                                    Trace.WriteLine(String.Format("Add save as definition. Old name = '{0}' New name = '{1}'", proposedFileName.OldFileName, proposedFileName.FileName))
                                                    ' The definition pairs the document's old file name
                                                    ' with the proposed one, together with the variable
                                                    ' values used to build it.
                                                    Dim definition = New Application.SaveAsDefinition(proposedFileName.OldFileName, proposedFileName.FileName)
                                                    Trace.WriteLine("Custom properties:")
                                                    definition.VariableValues = proposedFileName.VariableValues

                                                    For Each key In definition.VariableValues.Keys
                                                        Trace.WriteLine(String.Format("'{0}' = '{1}'", key, definition.VariableValues(key)))
                                                    Next

                                                    Application.SetSaveAsDefinition(definition)
                                                Else
                                                    ' '@note Generating filename resulted in empty string. Do not rename active document.
                                                    '       Don't delete entry - it has been cleared already! 
                                                    Trace.WriteLine("Generated file name is empty. Skip file naming.")
                                                End If
                                            End If
                                        End Using
                                    End Sub

            ' The action runs here on the caller's thread, so the definition is in place before
            ' the host shows the dialog.
            getFileNameAction.Invoke(Nothing)
            Trace.WriteLine("File name generated.")
        End Using
        ' Started last, after the name exists, so the thread never sees a half-finished
        ' generation.
        t.Start()
    End Sub
    ''' <summary>
    ''' Writes one line per descendant window: level + 1 spaces, the class name, then a space and
    ''' the text when the text is not empty. A level-0 Edit with text "a" becomes " Edit a".
    ''' </summary>
    Private Sub GetDialogStructure(ByVal stringBuilder As System.Text.StringBuilder, ByVal d As Window)
        d.EnumChildren(
                    Sub(className, text, level)
                        If String.IsNullOrEmpty(text) Then
                            stringBuilder.AppendFormat("{0}{1}", New String(" "c, level + 1), className)
                        Else
                            stringBuilder.AppendFormat("{0}{1} {2}", New String(" "c, level + 1), className, text)
                        End If
                        stringBuilder.AppendLine()
                    End Sub)
    End Sub

    Private Function PutDirectoryNameToSaveAsDialog(ByVal dirPath As String) As SaveAsDialogResult
        Using New TraceCategory()
            ' Top-level windows are searched only within the host's own process.
            Dim processId As Integer = SolidWorks.GetProcessID
            ' Dotted window class path. The first element is the top-level dialog class and each
            ' further element must be a direct child found under the previous one.
            Dim path = "#32770.WorkerW.ReBarWindow32.Address Band Root.msctls_progress32.ComboBoxEx32.ComboBox.Edit"

            Trace.TraceInformation(String.Format("Processing path: {0}", path))
            ' The queue is shared across all dialogs found. If a dialog lacks the first child, the
            ' next dialog is tried for the same child. Once the first child is found, the method
            ' returns on that dialog whatever the outcome.
            Dim pathQueue = New Queue(Of String)(path.Split("."c))
            Dim pathBuilder As New StringBuilder()


            Trace.TraceInformation(String.Format("Finding windows: {0}", pathQueue.Peek))
            Dim dialogs = Window.FindWindows(pathQueue.Dequeue, processId, Nothing)
            For Each d In dialogs
                Trace.TraceInformation(String.Format("Finding child: {0}", pathQueue.Peek))
                Dim actualElement As Window = d.FindChild(pathQueue.Peek, Nothing)

                If Not actualElement Is Nothing Then
                    pathBuilder.Append(pathQueue.Dequeue)
                    ' Each further class name must be a child of the element found so far; one
                    ' miss leaves the loop, so the dialog structure is recorded below.
                    While pathQueue.Count > 0
                        Trace.TraceInformation(String.Format("Finding child: {0}", pathQueue.Peek))
                        actualElement = actualElement.FindChild(pathQueue.Peek, Nothing)

                        If actualElement Is Nothing Then
                            Trace.TraceInformation("Dialog not found.")
                            Exit While
                        Else
                            pathBuilder.Append(".")
                            pathBuilder.Append(pathQueue.Dequeue)

                        End If
                    End While

                    If actualElement Is Nothing Then
                        Dim dialogStructure As New System.Text.StringBuilder()
                        GetDialogStructure(dialogStructure, d)
                        Trace.TraceInformation("Dialog not found. Dialog structure:")
                        Trace.TraceInformation(dialogStructure.ToString)
                        ' The recorded path is what matched below the dialog. For example,
                        ' "WorkerW.ReBarWindow32" means "Address Band Root" was the first missing
                        ' class.
                        SettingFileNameToSaveAsDialog.Failure(pathBuilder.ToString, dialogStructure.ToString)
                        Return SaveAsDialogResult.DialogNotFound
                    Else
                        ' The directory box gets ApplyReturnKey set to True before its text,
                        ' whereas the file name box gets False.
                        actualElement.ApplyReturnKey = True
                        actualElement.Text = dirPath
                        Return SaveAsDialogResult.Success
                    End If
                End If
            Next
            Trace.TraceInformation("Did not find a saveas dialog at all.")
        End Using
        ' Also reached when dialogs of the top class exist but none of them has the first child.
        Return SaveAsDialogResult.DialogNotFound
    End Function
    ''' <summary>
    ''' Tries three class paths in order. The first two lead to an edit box that takes the file
    ''' name; a match on the third means a message box is in front, which is reported as
    ''' WarningDialogFound. The text-setting mode is read from the settings and set on Window before
    ''' any search.
    ''' </summary>
    Private Function PutFileNameToSaveAsDialog(ByVal getText As Func(Of SolbeLia.ObveVik.Activities.FileNameResult)) As SaveAsDialogResult
        Using New TraceCategory()
            Dim processId As Integer = SolidWorks.GetProcessID
            Trace.WriteLine("Find save as window and put file name to edit box...")

            Window.SetTextMode = CType(Application.Settings.SaveAsDialogSetTextMode, SetTextMode)
            Dim paths As String() = {"#32770.DUIViewWndClassName.DirectUIHWND.FloatNotifySink.ComboBox.Edit",
                            "#32770.Edit", "#32770.DirectUIHWND.CtrlNotifySink"}
            For Each p In paths
                ' Each path opens its own recording scope, so the Success and Failure calls below
                ' are recorded against the path being tried.
                Using New SettingFileNameToSaveAsDialog(p)
                    Trace.WriteLine(String.Format("Processing path: {0}", p))
                    ' Each path builds a fresh queue, so a partial match on one path does not
                    ' affect the next.
                    Dim pathQueue = New Queue(Of String)(p.Split("."c))
                    Dim pathBuilder As New StringBuilder()


                    Trace.WriteLine(String.Format("Finding windows: {0}", pathQueue.Peek))
                    Dim dialogs = Window.FindWindows(pathQueue.Dequeue, processId, Nothing)
                    ' Unlike the directory search, a Nothing result from FindWindows is checked
                    ' here and moves on to the next path.
                    Trace.WriteLine(String.Format("Dialogs is null: {0}", dialogs Is Nothing))
                    If Not dialogs Is Nothing Then
                        For Each d In dialogs
                            Trace.WriteLine(String.Format("Finding child: {0}", pathQueue.Peek))
                            Dim actualElement As Window = d.FindChild(pathQueue.Peek, Nothing)

                            If Not actualElement Is Nothing Then
                                Trace.WriteLine(String.Format("Child found: {0}", pathQueue.Peek))
                                pathBuilder.Append(pathQueue.Dequeue)
                                While pathQueue.Count > 0
                                    Trace.WriteLine(String.Format("Finding child: {0}", pathQueue.Peek))
                                    actualElement = actualElement.FindChild(pathQueue.Peek, Nothing)

                                    If actualElement Is Nothing Then
                                        Trace.WriteLine("Dialog not found.")
                                        ' A miss after the first child leaves the loop, so the
                                        ' dialog structure is recorded below. Remaining dialogs and
                                        ' paths are not tried in this call; the caller's retry loop
                                        ' covers that.
                                        Exit While
                                    Else
                                        pathBuilder.Append(".")
                                        pathBuilder.Append(pathQueue.Dequeue)

                                    End If
                                End While

                                If actualElement Is Nothing Then
                                    Dim dialogStructure As New System.Text.StringBuilder()
                                    GetDialogStructure(dialogStructure, d)
                                    Trace.WriteLine("Dialog not found. Dialog structure:")
                                    Trace.WriteLine(dialogStructure.ToString)
                                    SettingFileNameToSaveAsDialog.Failure(pathBuilder.ToString, dialogStructure.ToString)
                                    Return SaveAsDialogResult.DialogNotFound
                                Else
                                    ' The reference comparison holds only for the third array
                                    ' element, which is the warning path.
                                    If p Is paths.Last Then
                                        ' '@note Found a MessageBox-Dlg. 
                                        Trace.WriteLine("Found warning dialog")
                                        Return SaveAsDialogResult.WarningDialogFound
                                    Else
                                        ' The getter is called only once a name box has been
                                        ' found. A Nothing result, or an empty file name, returns
                                        ' GeneratedFileNameWasEmpty without touching the box.
                                        Dim fnr As ObveVik.Activities.FileNameResult = getText.Invoke
                                        Dim fileName As String = If(fnr Is Nothing, Nothing, fnr.FileName)
                                        Trace.WriteLine(String.Format("GetText value = {0}", fileName))
                                        SettingFileNameToSaveAsDialog.Success(String.Format("FileName = {0}", fileName))

                                        If String.IsNullOrEmpty(fileName) Then
                                            Return SaveAsDialogResult.GeneratedFileNameWasEmpty
                                        End If
                                        Trace.TraceInformation(String.Format("Set dialog text to = {0}", fileName))


                                        ' The file name is written with ApplyReturnKey False; only
                                        ' the directory write that may follow uses True.
                                        actualElement.ApplyReturnKey = False
                                        actualElement.Text = fileName

                                        Try
                                            Trace.TraceInformation("Try set directory name...")

                                            Dim putFileName As SaveAsDialogResult = SaveAsDialogResult.Success

                                            ' fnr is not Nothing here, because an empty or missing
                                            ' file name has already returned.
                                            Dim dirName = fnr.DirectoryName
                                            If Not String.IsNullOrWhiteSpace(dirName) Then
                                                Trace.TraceInformation("Generated directory name = '{0}'", dirName)
                                                ' The pause comes from settings and runs between the
                                                ' name and directory writes. A failed directory
                                                ' write is only traced, and Success is still
                                                ' returned because the name was written.
                                                Thread.Sleep(Application.Settings.SaveAsDialogDirectoryNameDelay)
                                                putFileName = PutDirectoryNameToSaveAsDialog(dirName)
                                            Else
                                                Trace.TraceInformation("Generated directory name is empty.")
                                            End If
                                            If putFileName <> SaveAsDialogResult.Success Then
                                                Trace.TraceError("Directory result = '{0}'", putFileName)
                                            End If
                                        Catch ex As Exception
                                            Trace.WriteLine("Exception when trying to put directory name in save as dialog.")
                                            Trace.WriteLine(ex)
                                        End Try


                                        Return SaveAsDialogResult.Success
                                    End If
                                End If
                            Else
                                ' The queue is unchanged here, so the next dialog of the same
                                ' class is tried for the same first child.
                                Trace.WriteLine(String.Format("Child not found: {0}", pathQueue.Peek))
                            End If
                        Next
                    End If
                End Using
            Next
            ' Reached only when no dialog matched the first child on any of the three paths.
            SettingFileNameToSaveAsDialog.Failure("Did not find a saveas dialog at all.")
            Trace.WriteLine("Did not find a saveas dialog at all.")
        End Using
        Return SaveAsDialogResult.DialogNotFound
    End Function
    ''' <summary>
    ''' Get server key string.
    ''' </summary>
    Protected Overrides Function GetPartnerEntitlement() As String
        Return "YOUR_PARTNER_ENTITLEMENT_KEY"
    End Function
#End Region


#Region "Custom command entry points"
    ''' <summary>
    ''' Custom command slots run from 0 through 20, and each one pairs an Invoke and an Enable keyed
    ''' by its own method name.
    ''' </summary>
    Public Overridable Sub CustomCommand_0_Invoke()
        InvokeCommand("CustomCommand_0_Invoke")
    End Sub

    ''' <summary>
    ''' Unlike the mode and menu Enable functions, the slots delegate their null check to
    ''' GetCommandState.
    ''' </summary>
    Public Overridable Function CustomCommand_0_Enable() As Integer
        Return GetCommandState("CustomCommand_0_Enable")
    End Function

    Public Overridable Sub CustomCommand_1_Invoke()
        InvokeCommand("CustomCommand_1_Invoke")
    End Sub

    Public Overridable Function CustomCommand_1_Enable() As Integer
        Return GetCommandState("CustomCommand_1_Enable")
    End Function

    Public Overridable Sub CustomCommand_2_Invoke()
        InvokeCommand("CustomCommand_2_Invoke")
    End Sub

    Public Overridable Function CustomCommand_2_Enable() As Integer
        Return GetCommandState("CustomCommand_2_Enable")
    End Function

    Public Overridable Sub CustomCommand_3_Invoke()
        InvokeCommand("CustomCommand_3_Invoke")
    End Sub

    Public Overridable Function CustomCommand_3_Enable() As Integer
        Return GetCommandState("CustomCommand_3_Enable")
    End Function

    Public Overridable Sub CustomCommand_4_Invoke()
        InvokeCommand("CustomCommand_4_Invoke")
    End Sub

    Public Overridable Function CustomCommand_4_Enable() As Integer
        Return GetCommandState("CustomCommand_4_Enable")
    End Function

    Public Overridable Sub CustomCommand_5_Invoke()
        InvokeCommand("CustomCommand_5_Invoke")
    End Sub

    Public Overridable Function CustomCommand_5_Enable() As Integer
        Return GetCommandState("CustomCommand_5_Enable")
    End Function

    Public Overridable Sub CustomCommand_6_Invoke()
        InvokeCommand("CustomCommand_6_Invoke")
    End Sub

    Public Overridable Function CustomCommand_6_Enable() As Integer
        Return GetCommandState("CustomCommand_6_Enable")
    End Function

    Public Overridable Sub CustomCommand_7_Invoke()
        InvokeCommand("CustomCommand_7_Invoke")
    End Sub

    Public Overridable Function CustomCommand_7_Enable() As Integer
        Return GetCommandState("CustomCommand_7_Enable")
    End Function

    Public Overridable Sub CustomCommand_8_Invoke()
        InvokeCommand("CustomCommand_8_Invoke")
    End Sub

    Public Overridable Function CustomCommand_8_Enable() As Integer
        Return GetCommandState("CustomCommand_8_Enable")
    End Function

    Public Overridable Sub CustomCommand_9_Invoke()
        InvokeCommand("CustomCommand_9_Invoke")
    End Sub

    Public Overridable Function CustomCommand_9_Enable() As Integer
        Return GetCommandState("CustomCommand_9_Enable")
    End Function

    Public Overridable Sub CustomCommand_10_Invoke()
        InvokeCommand("CustomCommand_10_Invoke")
    End Sub

    Public Overridable Function CustomCommand_10_Enable() As Integer
        Return GetCommandState("CustomCommand_10_Enable")
    End Function

    Public Overridable Sub CustomCommand_11_Invoke()
        InvokeCommand("CustomCommand_11_Invoke")
    End Sub

    Public Overridable Function CustomCommand_11_Enable() As Integer
        Return GetCommandState("CustomCommand_11_Enable")
    End Function

    Public Overridable Sub CustomCommand_12_Invoke()
        InvokeCommand("CustomCommand_12_Invoke")
    End Sub

    Public Overridable Function CustomCommand_12_Enable() As Integer
        Return GetCommandState("CustomCommand_12_Enable")
    End Function

    Public Overridable Sub CustomCommand_13_Invoke()
        InvokeCommand("CustomCommand_13_Invoke")
    End Sub

    Public Overridable Function CustomCommand_13_Enable() As Integer
        Return GetCommandState("CustomCommand_13_Enable")
    End Function

    Public Overridable Sub CustomCommand_14_Invoke()
        InvokeCommand("CustomCommand_14_Invoke")
    End Sub

    Public Overridable Function CustomCommand_14_Enable() As Integer
        Return GetCommandState("CustomCommand_14_Enable")
    End Function

    Public Overridable Sub CustomCommand_15_Invoke()
        InvokeCommand("CustomCommand_15_Invoke")
    End Sub

    Public Overridable Function CustomCommand_15_Enable() As Integer
        Return GetCommandState("CustomCommand_15_Enable")
    End Function

    Public Overridable Sub CustomCommand_16_Invoke()
        InvokeCommand("CustomCommand_16_Invoke")
    End Sub

    Public Overridable Function CustomCommand_16_Enable() As Integer
        Return GetCommandState("CustomCommand_16_Enable")
    End Function

    Public Overridable Sub CustomCommand_17_Invoke()
        InvokeCommand("CustomCommand_17_Invoke")
    End Sub

    Public Overridable Function CustomCommand_17_Enable() As Integer
        Return GetCommandState("CustomCommand_17_Enable")
    End Function

    Public Overridable Sub CustomCommand_18_Invoke()
        InvokeCommand("CustomCommand_18_Invoke")
    End Sub

    Public Overridable Function CustomCommand_18_Enable() As Integer
        Return GetCommandState("CustomCommand_18_Enable")
    End Function

    Public Overridable Sub CustomCommand_19_Invoke()
        InvokeCommand("CustomCommand_19_Invoke")
    End Sub

    Public Overridable Function CustomCommand_19_Enable() As Integer
        Return GetCommandState("CustomCommand_19_Enable")
    End Function

    Public Overridable Sub CustomCommand_20_Invoke()
        InvokeCommand("CustomCommand_20_Invoke")
    End Sub

    Public Overridable Function CustomCommand_20_Enable() As Integer
        Return GetCommandState("CustomCommand_20_Enable")
    End Function
#End Region

#Region "Protected methods"

    ''' <summary>
    ''' Returns state 0 while CommandManager is Nothing, otherwise the command manager's state for
    ''' the given name. Every custom command and user-defined mode Enable function goes through it.
    ''' </summary>
    Private Function GetCommandState(ByVal commandName As String) As SolbeLia.SolidWorks.AddIn.CommandItemState
        If CommandManager Is Nothing Then
            Return 0
        Else
            Return CommandManager.GetCommandState(commandName)
        End If
    End Function
#End Region

#Region "Custom mode entry points"
    ''' <summary>
    ''' User-defined mode slots also run from 0 through 20 and forward their names in the same way
    ''' as the custom commands.
    ''' </summary>
    Public Overridable Sub UserDefinedMode_0_Invoke()
        InvokeCommand("UserDefinedMode_0_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_0_Enable() As Integer
        Return GetCommandState("UserDefinedMode_0_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_1_Invoke()
        InvokeCommand("UserDefinedMode_1_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_1_Enable() As Integer
        Return GetCommandState("UserDefinedMode_1_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_2_Invoke()
        InvokeCommand("UserDefinedMode_2_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_2_Enable() As Integer
        Return GetCommandState("UserDefinedMode_2_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_3_Invoke()
        InvokeCommand("UserDefinedMode_3_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_3_Enable() As Integer
        Return GetCommandState("UserDefinedMode_3_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_4_Invoke()
        InvokeCommand("UserDefinedMode_4_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_4_Enable() As Integer
        Return GetCommandState("UserDefinedMode_4_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_5_Invoke()
        InvokeCommand("UserDefinedMode_5_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_5_Enable() As Integer
        Return GetCommandState("UserDefinedMode_5_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_6_Invoke()
        InvokeCommand("UserDefinedMode_6_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_6_Enable() As Integer
        Return GetCommandState("UserDefinedMode_6_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_7_Invoke()
        InvokeCommand("UserDefinedMode_7_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_7_Enable() As Integer
        Return GetCommandState("UserDefinedMode_7_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_8_Invoke()
        InvokeCommand("UserDefinedMode_8_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_8_Enable() As Integer
        Return GetCommandState("UserDefinedMode_8_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_9_Invoke()
        InvokeCommand("UserDefinedMode_9_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_9_Enable() As Integer
        Return GetCommandState("UserDefinedMode_9_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_10_Invoke()
        InvokeCommand("UserDefinedMode_10_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_10_Enable() As Integer
        Return GetCommandState("UserDefinedMode_10_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_11_Invoke()
        InvokeCommand("UserDefinedMode_11_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_11_Enable() As Integer
        Return GetCommandState("UserDefinedMode_11_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_12_Invoke()
        InvokeCommand("UserDefinedMode_12_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_12_Enable() As Integer
        Return GetCommandState("UserDefinedMode_12_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_13_Invoke()
        InvokeCommand("UserDefinedMode_13_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_13_Enable() As Integer
        Return GetCommandState("UserDefinedMode_13_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_14_Invoke()
        InvokeCommand("UserDefinedMode_14_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_14_Enable() As Integer
        Return GetCommandState("UserDefinedMode_14_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_15_Invoke()
        InvokeCommand("UserDefinedMode_15_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_15_Enable() As Integer
        Return GetCommandState("UserDefinedMode_15_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_16_Invoke()
        InvokeCommand("UserDefinedMode_16_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_16_Enable() As Integer
        Return GetCommandState("UserDefinedMode_16_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_17_Invoke()
        InvokeCommand("UserDefinedMode_17_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_17_Enable() As Integer
        Return GetCommandState("UserDefinedMode_17_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_18_Invoke()
        InvokeCommand("UserDefinedMode_18_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_18_Enable() As Integer
        Return GetCommandState("UserDefinedMode_18_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_19_Invoke()
        InvokeCommand("UserDefinedMode_19_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_19_Enable() As Integer
        Return GetCommandState("UserDefinedMode_19_Enable")
    End Function

    Public Overridable Sub UserDefinedMode_20_Invoke()
        InvokeCommand("UserDefinedMode_20_Invoke")
    End Sub

    Public Overridable Function UserDefinedMode_20_Enable() As Integer
        Return GetCommandState("UserDefinedMode_20_Enable")
    End Function
#End Region

#Region "Private classes"
    ''' <summary>
    ''' Keeps the document in the one WithEvents field that matches its document type, so only that
    ''' type's save events are handled. A cancelled save invokes the callback once and then drops
    ''' it. A completed save drops the callback without calling it.
    ''' </summary>
    Private Class PostSaveAsNotifyHandler
        Private WithEvents _part As PartDoc = Nothing
        Private WithEvents _assy As AssemblyDoc = Nothing
        Private WithEvents _drw As DrawingDoc = Nothing
        Private _callback As Action

        Friend Sub New(ByVal doc As ModelDoc2, ByVal callback As Action)
            _callback = callback
            ' GetType here is ModelDoc2's document type code, cast to swDocumentTypes_e. Any other
            ' type sets no field, so no events are handled and the callback is never called.
            Select Case CType(doc.GetType, swDocumentTypes_e)
                Case swDocumentTypes_e.swDocPART
                    _part = DirectCast(doc, PartDoc)
                Case swDocumentTypes_e.swDocASSEMBLY
                    _assy = DirectCast(doc, AssemblyDoc)
                Case swDocumentTypes_e.swDocDRAWING
                    _drw = DirectCast(doc, DrawingDoc)
            End Select
            ' '@note Handle events and destroy object in event handler. It will not fire, if document has read only file or is opened as view only!
        End Sub

        ''' <summary>
        ''' Assigning Nothing to a WithEvents field detaches its handlers, so each handler in this
        ''' class runs at most once per save.
        ''' </summary>
        Private Function _assy_FileSavePostNotify(ByVal saveType As Integer, ByVal FileName As String) As Integer Handles _assy.FileSavePostNotify
            _assy = Nothing
            _callback = Nothing
            Return 0
        End Function
        Private Function _drw_FileSavePostNotify(ByVal saveType As Integer, ByVal FileName As String) As Integer Handles _drw.FileSavePostNotify
            _drw = Nothing
            _callback = Nothing
            Return 0
        End Function
        Private Function _part_FileSavePostNotify(ByVal saveType As Integer, ByVal FileName As String) As Integer Handles _part.FileSavePostNotify
            _part = Nothing
            _callback = Nothing
            Return 0
        End Function

        ''' <summary>
        ''' The callback passed by CreateApplication enqueues a return to home mode. It is cleared
        ''' after the call, so a later cancel cannot repeat it.
        ''' </summary>
        Private Function _part_FileSavePostCancelNotify() As Integer Handles _part.FileSavePostCancelNotify
            _part = Nothing
            _callback.Invoke()
            _callback = Nothing
            Return 0
        End Function

        ''' <summary>
        ''' The assembly counterpart of the part cancel handler: it detaches, invokes the callback
        ''' and clears it.
        ''' </summary>
        Private Function _assy_FileSavePostCancelNotify() As Integer Handles _assy.FileSavePostCancelNotify
            _assy = Nothing
            _callback.Invoke()
            _callback = Nothing
            Return 0
        End Function
        ''' <summary>
        ''' The drawing counterpart: it detaches first, so the callback runs once.
        ''' </summary>
        Private Function _drw_FileSavePostCancelNotify() As Integer Handles _drw.FileSavePostCancelNotify
            _drw = Nothing
            _callback.Invoke()
            _callback = Nothing
            Return 0
        End Function

    End Class
#End Region
End Class
