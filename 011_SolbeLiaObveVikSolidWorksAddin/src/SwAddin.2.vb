' Runs the SolidWorks add-in: it builds the ObveVik services and the WPF view and mode factories,
' and forwards every generated menu callback by name to the command manager. Service lookups try
' the base class first, then the two factories, then the ObveVik services. Save As with a new
' number spans several threads. A background thread sets _renameOnSaveAs and runs command 620, and
' OnCommandOpened sees that command and calls TryPutFilenameToSaveAsDialog. That method enqueues
' filename generation, then starts a thread that polls for the Save As dialog and types the
' proposed name into its edit box.
Imports SolbeLia.ObveVik.Application
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6

Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports System.Reactive.Linq
Imports DotNetProxy
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swcommands


<SolidWorksTools.SwAddin(Description:="Custom property management add-in for SolidWorks",
                         Title:="ObveVik 6",
                         LoadAtStartup:=True)>
<System.Runtime.InteropServices.Guid("AF2B721A-8CFC-4C3E-B861-6ED0A083CDF6"),
System.Runtime.InteropServices.ComVisible(True), CLSCompliant(False)>
Public Class SwAddin
    Inherits SolbeLia.SolidWorks.AddIn.AddinBase

    ''' <summary>
    ''' Built in InitializeServices, disposed in TerminateServices, and the last fallback of
    ''' GetService.
    ''' </summary>
    Private _services As ObveVik.Services

#Region " Code Generation "
    ''' <summary>
    ''' Each Invoke and Enable member passes its own name as the command key, so renaming a method
    ''' without changing its string breaks the link to the command manager.
    ''' </summary>
    Public Overridable Sub Modes_HomeMode_Invoke()
        CommandManager.InvokeCommand("Modes_HomeMode_Invoke")
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Invoke()
        CommandManager.InvokeCommand("MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Invoke")
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Invoke()
        CommandManager.InvokeCommand("MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Invoke")
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_ShowTaskWindowCommand_Invoke()
        CommandManager.InvokeCommand("MainUserInterface_SolidWorksAddinMenu_ShowTaskWindowCommand_Invoke")
    End Sub
    Public Overridable Sub Modes_ActivationMode_Invoke()
        CommandManager.InvokeCommand("Modes_ActivationMode_Invoke")
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke()
        CommandManager.InvokeCommand("MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Invoke")
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke()
        CommandManager.InvokeCommand("MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Invoke")
    End Sub
    Public Overridable Sub Modes_OptionsMode_Invoke()
        CommandManager.InvokeCommand("Modes_OptionsMode_Invoke")
    End Sub
    Public Overridable Sub Modes_PropertiesMode_Invoke()
        CommandManager.InvokeCommand("Modes_PropertiesMode_Invoke")
    End Sub
    Public Overridable Sub MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Invoke()
        CommandManager.InvokeCommand("MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Invoke")
    End Sub
    ''' <summary>
    ''' The Enable functions return the command manager's state for the same key, converted to
    ''' Integer for the SolidWorks callback.
    ''' </summary>
    Public Overridable Function Modes_HomeMode_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("Modes_HomeMode_Enable"))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_EditProfileCommand_Enable"))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_OpenProfileCommand_Enable"))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_ShowTaskWindowCommand_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_ShowTaskWindowCommand_Enable"))
    End Function
    Public Overridable Function Modes_ActivationMode_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("Modes_ActivationMode_Enable"))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("MainUserInterface_SolidWorksHelpMenu_ShowAboutDialogCommand_Enable"))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("MainUserInterface_SolidWorksHelpMenu_ShowHelpCommand_Enable"))
    End Function
    Public Overridable Function Modes_OptionsMode_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("Modes_OptionsMode_Enable"))
    End Function
    Public Overridable Function Modes_PropertiesMode_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("Modes_PropertiesMode_Enable"))
    End Function
    Public Overridable Function MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Enable() As Integer
        Return CInt(CommandManager.GetCommandState("MainUserInterface_SolidWorksAddinMenu_SaveWithNewNumberCommand_Enable"))
    End Function
#End Region

    ''' <summary>
    ''' The order matters: the factories must exist before GetService runs below, because GetService
    ''' looks through them when the base and the services return nothing.
    ''' </summary>
    Public Overrides Sub InitializeServices()
        MyBase.InitializeServices()
        Me._services = New ObveVik.Services(Me.SolidWorks, Me.Application)
        Me._viewFactory = New Wpf.ViewFactory(Me.GetType().Assembly)
        Me._viewFactory.Initialize("AddIn")
        Me._modeFactory = New Library.Application.CallingAssemblyModeFactory(Me.Application)
        Me._modeFactory.Initialize("AddIn")

        Dim documentContextService As IDocumentContextService = Me.GetService(Of IDocumentContextService)()
        If Not documentContextService Is Nothing Then
            ' Throttle passes on a feed item only after 100 ms without a newer one, so a burst of
            ' context changes becomes one call, and ObserveOnDispatcher delivers that call on the
            ' dispatcher thread.
            Me._documentContextServiceSubscription = documentContextService _
                .Throttle(TimeSpan.FromMilliseconds(100)) _
                .ObserveOnDispatcher() _
                .Subscribe(AddressOf Me.HandleDocumentContextServiceFeed)
        End If
    End Sub
    Public Overrides Sub TerminateServices()
        ' The subscription is disposed first so that no throttled feed item reaches the handler
        ' while the services below are being torn down.
        If Not Me._documentContextServiceSubscription Is Nothing Then
            Me._documentContextServiceSubscription.Dispose()
            Me._documentContextServiceSubscription = Nothing
        End If

        MyBase.TerminateServices()

        Me._services.Dispose()
        Me._viewFactory = Nothing
        Me._modeFactory = Nothing
    End Sub
    ''' <summary>
    ''' The base lookup wins. Then the mode factory and view factory are checked by assignability,
    ''' so asking for any base type or interface they implement returns the factory itself, and only
    ''' after that is _services asked.
    ''' </summary>
    Public Overrides Function GetService(Of T As Class)() As T
        Dim service As T = MyBase.GetService(Of T)()
        If service Is Nothing Then
            For Each aService As Object In {Me._modeFactory, Me._viewFactory}
                If GetType(T).IsAssignableFrom(aService.GetType()) Then
                    Return CType(aService, T)
                End If
            Next
            Return Me._services.GetService(Of T)
        Else
            Return service
        End If
    End Function

    ''' <summary>
    ''' Shadows the base property with the concrete Application created in CreateApplication, so the
    ''' cast holds as long as that method is the only source.
    ''' </summary>
    Public Overloads ReadOnly Property Application As Application
        Get
            Return CType(MyBase.Application, Application)
        End Get
    End Property
    ''' <summary>
    ''' The host's save-as entry points are wired to this class as delegates, so the application
    ''' triggers dialogs through the add-in rather than calling SolidWorks itself.
    ''' </summary>
    Protected Overrides Function CreateApplication() As IApplication
        Dim app As New Application(Me)
        app.ShowSaveDocumentAsDialog = AddressOf Me.ShowSaveDocumentAsDialog
        app.ShowSaveDocumentAsDialogWithNewNumber = AddressOf Me.ShowSaveDocumentAsDialogWithNewNumber
        app.CanSaveAsDocument = AddressOf Me._canSaveAsDocument
        Return app
    End Function
    Protected Overrides Function GetCommandManagerBaseId() As Integer
        Return 350
    End Function
    Protected Overrides Function GetSolidWorksMaximumSupportedVersion() As System.Version
        Return Nothing
    End Function
    Protected Overrides Function GetSolidWorksMinimumSupportedVersion() As System.Version
        Return New System.Version(19, 0)
    End Function
    Protected Overrides Sub HandleException(ex As Exception)
        Dim text As String = String.Empty

        Dim tp As ITranslationProvider = Me.GetService(Of ITranslationProvider)
        If Not tp Is Nothing Then
            ' The key is built from the full type name, for example an IOException gives
            ' "Exceptions.System.IO.IOException", and the exception message is passed along with
            ' it.
            Dim id As String = System.String.Format("Exceptions.{0}", ex.GetType().FullName)
            text = tp.Translate(id, ex.Message)
        End If

        ' When no translation provider exists or the translation is empty, the full exception text
        ' with stack trace is shown instead.
        If System.String.IsNullOrEmpty(text) Then
            MsgBox(ex.ToString())
        Else
            MsgBox(text)
        End If
    End Sub

#Region " Document Context Service "
    Private _documentContextServiceSubscription As IDisposable
    Private Sub HandleDocumentContextServiceFeed(feed As IFeed)

    End Sub
#End Region

    Protected Overrides Sub InitializeCommandManager()
        MyBase.InitializeCommandManager()
        ' Runs after the base setup, so the presenter's help menu is added to a command manager
        ' that already exists.
        CommandManager.AddGlobalMenu(Me.Application.Presenter.HelpMenu)
    End Sub

    Private _viewFactory As SolbeLia.Wpf.ViewFactory
    Private _modeFactory As SolbeLia.Library.Application.ModeFactory

    Protected Overrides Sub TerminateCommandManager()
        MyBase.TerminateCommandManager()

    End Sub
    Protected Overrides Function SolidWorks_DestroyNotify() As Integer
        ' Before the base handler runs, pending work is cancelled by enqueuing a no-op cancelling
        ' task and then cancelling all tasks, queued events are pumped, and the application is
        ' told its host is gone.
        Me.Application.CancelAndEnqueueTask(Sub(token) Return, _
                           "Cancel all tasks", _
                           Sub() Return, _
                           Nothing)
        Me.Application.CancelAllTasks()
        Me.Application.DoEvents()
        Me.Application.NotifyHostTerminated()
        Return MyBase.SolidWorks_DestroyNotify()
    End Function
    Public Overrides Sub OnApplicationTerminating(app As IApplication)
        MyBase.OnApplicationTerminating(app)
    End Sub
    Public Overrides Sub OnApplicationTerminated()
        MyBase.OnApplicationTerminated()
        ' The usage proxy is closed only after the base termination has run.
        Application.TerminateUsageProxy()
    End Sub

#Region " Renaming on SaveAs "
    Private Sub ReturnToHomeMode()
        Me.Application.ActivateHomeModeImmediately()
    End Sub
    ''' <summary>
    ''' Handles command notifications from SolidWorks and always returns 0.
    ''' </summary>
    Private Function OnCommandOpened(ByVal command As Integer, _
                                     ByVal arg As Integer) As Integer
        ' The early return skips the reset at the end, so _renameOnSaveAs survives notifications
        ' that arrive while document events are ignored.
        If Me.Application.IgnoreDocumentEvents Then
            Return 0
        End If
        Select Case CType(command, swCommands_e)
            Case CType(1625, swCommands_e)
                ' Return False: solidworks decides to run original command or not
                Return 0
            Case CType(2, swCommands_e)
                ' Unsaved documents (empty path) and existing read-only files both send the
                ' application back to home mode.
                Dim doc As IModelDoc2 = SolidWorks.ActiveDoc
                If Not doc Is Nothing Then
                    If System.String.IsNullOrEmpty(doc.GetPathName()) Then
                        'part is a new document that has not been saved to disk yet.
                        Me.ReturnToHomeMode()
                    Else
                        Dim fi As New System.IO.FileInfo(doc.GetPathName())
                        If fi.Exists AndAlso fi.IsReadOnly Then
                            Me.ReturnToHomeMode()
                        End If
                    End If
                End If
            ' This is the same command id that both save-as helpers run. Only here is the rename
            ' flag consumed, and only when it was set by ShowSaveDocumentAsDialogPart2.
            Case CType(620, swCommands_e)
                Me.ReturnToHomeMode()
                If _renameOnSaveAs Then
                    _renameOnSaveAs = False
                    Me.TryPutFilenameToSaveAsDialog()
                End If
            Case Else
                ' Any other command leaves properties mode for home mode through the non-immediate
                ' activation.
                If TypeOf Me.Application.ActiveMode Is PropertiesMode Then
                    Dim activePropertiesMode As PropertiesMode = DirectCast(Me.Application.ActiveMode, PropertiesMode)
                    Me.Application.ActivateHomeMode()
                End If
        End Select
        ' Cleared on every handled command, so a rename request only applies to the very next
        ' command notification.
        _renameOnSaveAs = False
        Return 0
    End Function

    ''' <summary>
    ''' Set by ShowSaveDocumentAsDialogPart2 on a worker thread and read and cleared in
    ''' OnCommandOpened.
    ''' </summary>
    Private _renameOnSaveAs As Boolean = False
    Private _feedSubscription As IDisposable
    Private _state As IDisposable

    Private Sub TryPutFilenameToSaveAsDialog()
        ' fnr is assigned inside the enqueued task and read by the thread through the lambda
        ' Function() fnr, so the thread sees whatever value the task has stored by the time a
        ' dialog is found.
        Dim fnr As FileNameResult = Nothing

        Dim thread As New System.Threading.Thread(
            Sub()
                ' The first attempt waits 500 ms, and each later attempt is 500 ms after the
                ' previous one. Ten "not found" results therefore take roughly 5.5 s before giving
                ' up.
                System.Threading.Thread.Sleep(500)
                Try
                    Dim count As Integer = 10
                    While count > 0
                        Select Case Me.PutFileNameToSaveAsDialog(Function() fnr)
                            Case SaveAsDialogResult.Success
                                Trace.TraceInformation("Putting filename succeeded.", "Add-In")
                                Return
                            Case SaveAsDialogResult.DialogNotFound
                                ' Only a missing dialog uses up an attempt.
                                count -= 1
                                Trace.TraceInformation("Putting filename failed: dialog not found.", "Add-In")
                            ' An empty proposal ends the retries at once and drops the stored
                            ' save-as definitions.
                            Case SaveAsDialogResult.GeneratedFileNameWasEmpty
                                Trace.TraceInformation("Putting filename failed: filename was empty.", "Add-In")
                                Me.Application.ClearSaveAsDefinitions()
                                Return
                            Case SaveAsDialogResult.WarningDialogFound
                                Trace.TraceInformation("Putting filename failed: warning dialog is visible.",
                                                       "Add-In")
                                ' A visible warning dialog resets the budget to 10, so polling
                                ' continues for as long as the warning keeps being found.
                                count = 10
                        End Select
                        System.Threading.Thread.Sleep(500)
                    End While
                    ' Reached after ten "not found" results. The save-as definitions are cleared
                    ' so they do not apply to a later save.
                    Me.Application.ClearSaveAsDefinitions()
                    Trace.TraceInformation("Putting filename failed.", "Add-In")
                Catch ex As Exception
                    Trace.TraceError(ex.ToString(), "Add-In")
                    UsageRecorder.RecordException(ex, "Trying to put filename into saveas dialog.")
                End Try
            End Sub)

        ' Generates the proposed name, replaces any earlier save-as definitions with one mapping
        ' the old file name to the new one, and passes the Sub that starts the filler thread as
        ' the argument after the task's name.
        Me.Application.EnqueueTask(Sub(token)
                                       fnr = Me.Application.GenerateProposedFileNameForActiveDocument()
                                       Me.Application.ClearSaveAsDefinitions()
                                       If (Not System.String.IsNullOrEmpty(fnr.FileName)) Then
                                           Dim definition As New Application.SaveAsDefinition(fnr.OldFileName,
                                                                                              fnr.FileName)
                                           definition.CustomProperties = fnr.CustomProperties
                                           Me.Application.AddSaveAsDefinition(definition)
                                       End If
                                   End Sub,
                                   "Generate filename",
                                   Sub() thread.Start(),
                                   Nothing)
    End Sub

    ''' <summary>
    ''' The outcome of one search pass. The retry loop in TryPutFilenameToSaveAsDialog decides what
    ''' to do from it.
    ''' </summary>
    Friend Enum SaveAsDialogResult As Integer
        DialogNotFound = 0
        WarningDialogFound = 1
        GeneratedFileNameWasEmpty = 2
        Success = 3
    End Enum

    ''' <summary>
    ''' Writes one line per child window, indented by level+1 spaces, with the class name and then
    ''' the text if it has any. For example, level 0 with class Button and text Save gives " Button
    ''' Save".
    ''' </summary>
    Private Sub GetDialogStructure(ByVal stringBuilder As System.Text.StringBuilder, ByVal d As Window)
        d.EnumChildren(Sub(className As String, text As String, level As Integer)
                           If System.String.IsNullOrEmpty(text) Then
                               stringBuilder.AppendFormat("{0}{1}", New String(" "c, level + 1), className)
                           Else
                               stringBuilder.AppendFormat("{0}{1} {2}", New String(" "c, level + 1), className,
                                                          text)
                           End If
                           stringBuilder.AppendLine()
                       End Sub)
    End Sub

    ''' <summary>
    ''' Each hierarchy is a dot-separated chain of window class names. The first entry is a
    ''' top-level window, and each later entry is a child of the previous one.
    ''' </summary>
    Private Function PutFileNameToSaveAsDialog(getText As Func(Of FileNameResult)) As SaveAsDialogResult
        ' Window.SetTextMode is set on the type, so the configured mode applies to every text
        ' assignment made by this search.
        Window.SetTextMode = CType(Me.Application.Settings.SaveAsDialogSetTextMode, SetTextMode)

        Dim hierarchies() As String = {
            "#32770.DUIViewWndClassName.DirectUIHWND.FloatNotifySink.ComboBox.Edit",
            "#32770.DirectUIHWND.CtrlNotifySink"}

        For Each hierarchy As String In hierarchies
            Using record As New UsageProxy.ObveVik6.SettingFileNameToSaveAsDialog(hierarchy)
                ' For the second hierarchy, the split gives three parts. The first is used for
                ' FindWindows, leaving two child levels in the queue.
                Dim parts As New Queue(Of String)(hierarchy.Split("."c))
                Dim path As New System.Text.StringBuilder()
                Dim windows As IEnumerable(Of Window) = Window.FindWindows(parts.Dequeue(), Nothing)
                For Each specificWindow As Window In windows

                    ' A top-level window whose first child does not match leaves the queue
                    ' untouched, so the next window is tried with the same parts.
                    Dim specificChild As Window = specificWindow.FindChild(parts.Peek(), Nothing)
                    If Not specificChild Is Nothing Then
                        path.Append(parts.Dequeue())
                        While parts.Count > 0
                            specificChild = specificChild.FindChild(parts.Peek(), Nothing)
                            If specificChild Is Nothing Then
                                ' Once the first child matches, a missing deeper level leaves
                                ' the loop so the dialog structure is recorded below.
                                Exit While
                            Else
                                path.Append(".")
                                path.Append(parts.Dequeue())
                            End If
                        End While
                        ' A window that matched its first child but not a deeper level ends the
                        ' whole search, and its child tree is recorded with the partial path.
                        If specificChild Is Nothing Then
                            Dim str As New System.Text.StringBuilder()
                            Me.GetDialogStructure(str, specificWindow)
                            UsageProxy.ObveVik6.SettingFileNameToSaveAsDialog.Failure(path.ToString(),
                                                                                          str.ToString())
                            Return SaveAsDialogResult.DialogNotFound
                        Else
                            ' Only a complete match of the first hierarchy counts as the Save As
                            ' edit box. A full match of the other hierarchy is reported as a
                            ' warning dialog.
                            If Not (hierarchy Is hierarchies.First()) Then
                                Return SaveAsDialogResult.WarningDialogFound
                            End If
                            ' The proposed name is fetched only now, after the dialog has been
                            ' found, so the generation task has had the whole polling time to
                            ' finish.
                            Dim result As FileNameResult = getText()
                            Dim newName As String = result.FileName
                            UsageProxy.ObveVik6.SettingFileNameToSaveAsDialog.Success(String.Format("FileName = {0}", newName))
                            If String.IsNullOrEmpty(newName) Then
                                Return SaveAsDialogResult.GeneratedFileNameWasEmpty
                            Else
                                specificChild.Text = newName
                                Return SaveAsDialogResult.Success
                            End If
                        End If
                    End If

                Next
            End Using
        Next
        ' Reached when no top-level window matched the first child level in either hierarchy.
        UsageProxy.ObveVik6.SettingFileNameToSaveAsDialog.Failure("Did not find a saveas dialog at all.")
        Return SaveAsDialogResult.DialogNotFound
    End Function

#End Region

#Region " SaveAs Button Override "
    ''' <summary>
    ''' Runs the plain save-as command on the active document and sets no rename flag, so
    ''' OnCommandOpened only returns to home mode.
    ''' </summary>
    Private Sub ShowSaveDocumentAsDialog()
        Dim doc As IModelDoc2 = SolidWorks.ActiveDoc
        If Not doc Is Nothing Then
            doc.Extension.RunCommand(620, _
                                     "ObveVik Activity: Save As...")
        End If
    End Sub

    Private Sub ShowSaveDocumentAsDialogWithNewNumber()
        'This code used to run only the saveas command - issue: the renaming of the properties window
        'is executed after saveas is actually put into the queue of pending windows commands. This
        'means, the old filename can not be replaced by the new one.
        'To fix this, we must wait for the properties window to be gone (by running the saveas command
        'asynchronously) and first then issue the saveas command.
        Dim renameAndSaveAs As New Threading.Thread(AddressOf Me.ShowSaveDocumentAsDialogPart2)
        renameAndSaveAs.Start()
    End Sub

    ''' <summary>
    ''' Sets the flag before running the command, so OnCommandOpened already sees it when the
    ''' save-as command notification arrives.
    ''' </summary>
    Private Sub ShowSaveDocumentAsDialogPart2()
        Dim doc As IModelDoc2 = SolidWorks.ActiveDoc
        If Not doc Is Nothing Then
            'Request to rename part before saving
            _renameOnSaveAs = True
            doc.Extension.RunCommand(620,
                                     "ObveVik: Save As...")
        End If
    End Sub

    ''' <summary>
    ''' Save As is offered whenever any document is active, whatever its path or read-only state.
    ''' </summary>
    Private Function _canSaveAsDocument() As Boolean
        Return Not SolidWorks.ActiveDoc Is Nothing
    End Function
#End Region

End Class
