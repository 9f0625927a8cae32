' Runs an Excel ribbon that prepares workbooks for an external configurator, launches it, and
' copies cell-binding text to the clipboard. Ribbon1_Load stores the Excel application in _xlApp
' and subscribes to workbook and sheet events, which enable or disable the ribbon buttons.
' Ribbon1_Close detaches those events and releases _xlApp, so every handler depends on Load having
' run first. Run and link buttons go through RunIfValidConfiguratorIsOpen, which requires a
' command worksheet, and then StartAutomateWorks, which tries a COM add-in in a running
' application before starting an executable from the setup directory. The copy buttons turn the
' selection into strings through GetRangeAddress and GetRangeExtension.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel
Imports MessageBox = System.Windows.MessageBox
Imports Clipboard = System.Windows.Clipboard

<CLSCompliant(False)>
Public Class Ribbon1

    ''' <summary>
    ''' Assigned in Ribbon1_Load, then released and cleared in Ribbon1_Close. Every button and event
    ''' handler dereferences it, so none of them can run outside that window.
    ''' </summary>
    Private _xlApp As Excel.Application
    ''' <summary>
    ''' Holds the add-new-list window only while it is open. ShowListViewDialog creates it, and
    ''' AddNewListDialogClosed closes it and sets it back to Nothing when the presenter raises
    ''' Closed.
    ''' </summary>
    Private _addNewListDialog As System.Windows.Window

    ''' <summary>
    ''' Read-only alias for _xlApp, used by several handlers. It returns Nothing before Load and
    ''' after Close.
    ''' </summary>
    Private ReadOnly Property ExcelApplication() As Excel.Application
        Get
            Return _xlApp
        End Get
    End Property

    ''' <summary>
    ''' Reads the current user's flag that decides whether run commands try the COM add-in first. A
    ''' missing value gives False, and so does an unparseable one, because Boolean.TryParse sets its
    ''' output to False on failure. If the key itself is absent, OpenSubKey returns Nothing,
    ''' GetValue throws, and the Catch returns False.
    ''' </summary>
    Public ReadOnly Property RunUsingSolidWorksAddIn() As Boolean
        Get
            Try
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\GarneRia Software\AutomateWorks 6\General")
                    Dim value As String = CStr(key.GetValue("RunUsingAutomateWorksAddIn"))
                    If value Is Nothing Then
                        Return False
                    Else
                        Dim result As Boolean = False
                        Boolean.TryParse(value, result)
                        RunUsingSolidWorksAddIn = result
                    End If
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same lookup for the link command, but with a different default. A missing value gives True,
    ''' while a missing key or any exception gives False. The True seed does not survive an
    ''' unparseable value, since TryParse resets it to False, so only a parseable true or a missing
    ''' value enables the add-in route.
    ''' </summary>
    Public ReadOnly Property LinkUsingSolidWorksAddIn() As Boolean
        Get
            Try
                Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\GarneRia Software\AutomateWorks 6\General")
                    Dim value As String = CStr(key.GetValue("LinkUsingAutomateWorksAddIn"))
                    If value Is Nothing Then
                        Return True
                    Else
                        Dim result As Boolean = True
                        Boolean.TryParse(value, result)
                        LinkUsingSolidWorksAddIn = result
                    End If
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' If SetupDirectoryName is Nothing or empty, it is returned unchanged, so callers must test
    ''' for that. A separator is added only when missing: C:\Setup and C:\Setup\ both give
    ''' C:\Setup\SolbeLia.AutomateWorks.SolidWorksAddin.dll.
    ''' </summary>
    Private ReadOnly Property AwAddinPath() As String
        Get
            Dim fullPath As String
            fullPath = ThisAddIn.SetupDirectoryName
            If Not String.IsNullOrEmpty(fullPath) Then
                If Not fullPath.EndsWith(Path.DirectorySeparatorChar) Then
                    fullPath += Path.DirectorySeparatorChar
                End If
                fullPath += "SolbeLia.AutomateWorks.SolidWorksAddin.dll"
            End If
            Return fullPath
        End Get
    End Property

    ''' <summary>
    ''' Built like AwAddinPath. When the setup directory is Nothing or empty, the result is too, and
    ''' StartAutomateWorks then shows its not-found message instead of starting a process.
    ''' </summary>
    Private ReadOnly Property CommandLIneAwExecutablePath() As String
        Get
            Dim fullPath As String
            fullPath = ThisAddIn.SetupDirectoryName
            If Not String.IsNullOrEmpty(fullPath) Then
                If Not fullPath.EndsWith(Path.DirectorySeparatorChar) Then
                    fullPath += Path.DirectorySeparatorChar
                End If
                fullPath += "AutomateWorksCommandLine.exe"
            End If
            Return fullPath
        End Get
    End Property

    ''' <summary>
    ''' Same construction for the executable started by LinkFromSWButton_Click, which runs it in a
    ''' normal window without waiting.
    ''' </summary>
    Private ReadOnly Property StandaloneAwExecutablePath() As String
        Get
            Dim fullPath As String
            fullPath = ThisAddIn.SetupDirectoryName
            If Not String.IsNullOrEmpty(fullPath) Then
                If Not fullPath.EndsWith(Path.DirectorySeparatorChar) Then
                    fullPath += Path.DirectorySeparatorChar
                End If
                fullPath += "AutomateWorksStandalone.exe"
            End If
            Return fullPath
        End Get
    End Property

    ''' <summary>
    ''' Same construction for the executable started by StartWorker. An empty result makes
    ''' StartWorker do nothing, without any message.
    ''' </summary>
    Private ReadOnly Property WorkerExecutablePath() As String
        Get
            Dim fullPath As String
            fullPath = ThisAddIn.SetupDirectoryName
            If Not String.IsNullOrEmpty(fullPath) Then
                If Not fullPath.EndsWith(Path.DirectorySeparatorChar) Then
                    fullPath += Path.DirectorySeparatorChar
                End If
                fullPath += "WorkerApplication.exe"
            End If
            Return fullPath
        End Get
    End Property

    ''' <summary>
    ''' Read by HelpButton_Click. The appended part contains a subfolder, so C:\Setup yields
    ''' C:\Setup\Documentation\ followed by the help file name.
    ''' </summary>
    Public ReadOnly Property HelpDocumentPath() As String
        Get
            Dim fullPath As String
            fullPath = ThisAddIn.SetupDirectoryName
            If Not String.IsNullOrEmpty(fullPath) Then
                If Not fullPath.EndsWith(Path.DirectorySeparatorChar) Then
                    fullPath += Path.DirectorySeparatorChar
                End If
                fullPath += "Documentation\AutomateWorks.chm"
            End If
            Return fullPath
        End Get
    End Property

#Region "Event handlers"

    ''' <summary>
    ''' The application reference must be stored before the AddHandler calls, because Ribbon1_Close
    ''' detaches the same five events from _xlApp. All workbook-dependent buttons start enabled,
    ''' whether or not a workbook is open yet.
    ''' </summary>
    Private Sub Ribbon1_Load(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load

        System.Diagnostics.Trace.WriteLine("Loading ribbon")

        Using helper As New ExcelHelper

            _xlApp = Globals.ThisAddIn.Application
            AddHandler _xlApp.WorkbookOpen, AddressOf ExcelApplication_WorkbookOpen
            AddHandler _xlApp.NewWorkbook, AddressOf ExcelApplication_NewWorkbook
            AddHandler _xlApp.WorkbookActivate, AddressOf ExcelApplication_WorkbookActivate
            AddHandler _xlApp.WorkbookBeforeClose, AddressOf ExcelApplication_WorkbookBeforeClose
            AddHandler _xlApp.SheetActivate, AddressOf ExcelApplication_SheetActivate

            Globals.ThisAddIn.Translate(Me)

            UpdateControls()

        End Using

    End Sub

    ''' <summary>
    ''' Handlers are removed while _xlApp is still a live reference. Only then is the COM wrapper
    ''' released and the field cleared, so any handler firing afterwards would find Nothing.
    ''' </summary>
    Private Sub Ribbon1_Close(sender As Object, e As EventArgs) Handles MyBase.Close
        Using helper As New ExcelHelper
            System.Diagnostics.Trace.WriteLine("Closing ribbon")
            RemoveHandler _xlApp.WorkbookOpen, AddressOf ExcelApplication_WorkbookOpen
            RemoveHandler _xlApp.NewWorkbook, AddressOf ExcelApplication_NewWorkbook
            RemoveHandler _xlApp.WorkbookActivate, AddressOf ExcelApplication_WorkbookActivate
            RemoveHandler _xlApp.WorkbookBeforeClose, AddressOf ExcelApplication_WorkbookBeforeClose
            RemoveHandler _xlApp.SheetActivate, AddressOf ExcelApplication_SheetActivate
            Try
                ' Empty
            Finally
                Marshal.ReleaseComObject(_xlApp)
                _xlApp = Nothing
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Opens the add-new-list window modally for the active workbook and returns only once it
    ''' closes. Without an active workbook it does nothing. The presenter is both the window's
    ''' DataContext and the source of its title, bound OneTime so later Header changes do not
    ''' retitle the window.
    ''' </summary>
    Private Sub ShowListViewDialog()
        Using helper As New ExcelHelper

            If ExcelApplication.ActiveWorkbook Is Nothing Then
                Return
            End If

            Dim addNewListDialogPresenter As New AddNewListDialogPresenter(ExcelApplication.ActiveWorkbook)

            ' This subscription is how the dialog ends: AddNewListDialogClosed closes
            ' _addNewListDialog, which releases the ShowDialog call below.
            AddHandler addNewListDialogPresenter.Closed, AddressOf AddNewListDialogClosed

            _addNewListDialog = New System.Windows.Window()

            With _addNewListDialog

                .Width = 240
                .Height = 260
                .WindowStartupLocation = WindowStartupLocation.CenterScreen
                .ResizeMode = ResizeMode.NoResize
                .Content = New AddNewListViewControl()
                .DataContext = addNewListDialogPresenter

                Dim headerBinding As New System.Windows.Data.Binding("Header") With {
                    .Source = addNewListDialogPresenter,
                    .Mode = System.Windows.Data.BindingMode.OneTime
                }
                System.Windows.Data.BindingOperations.SetBinding(_addNewListDialog, System.Windows.Window.TitleProperty, headerBinding)
                ' ShowDialog blocks here until the window closes, so the ExcelHelper scope stays
                ' open for the dialog's whole lifetime.
                .ShowDialog()

            End With

        End Using
    End Sub

    ''' <summary>
    ''' Detaches itself from the presenter before closing, so a second Closed event cannot reach a
    ''' window that has already been cleared.
    ''' </summary>
    Private Sub AddNewListDialogClosed(sender As Object, e As ClosedEventArgs)
        Dim addNewListDialogPresenter As AddNewListDialogPresenter = DirectCast(sender, AddNewListDialogPresenter)
        RemoveHandler addNewListDialogPresenter.Closed, AddressOf AddNewListDialogClosed
        _addNewListDialog.Close()
        _addNewListDialog = Nothing
    End Sub

    ''' <summary>
    ''' Uses the active-workbook callback purely as a presence test, since the flag is set only if
    ''' the lambda runs. ShowListViewDialog repeats its own ActiveWorkbook check before building the
    ''' window.
    ''' </summary>
    Private Sub AddNewMenuButton_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles AddNewMenuButton.Click

        Dim hasActiveWorkbook As Boolean = False

        _xlApp.UsingActiveWorkbook(Sub(wb)
                                       hasActiveWorkbook = True
                                   End Sub)

        If hasActiveWorkbook Then
            ShowListViewDialog()
            Return
        End If

        Dim noActiveWorkbook As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NoActiveWorkbook")
        Dim notificationCaption As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NotificationCaption")
        MessageBox.Show(noActiveWorkbook, notificationCaption, MessageBoxButton.OK, MessageBoxImage.Information)

    End Sub

    ''' <summary>
    ''' Shared guard for the copy buttons. It runs the callback only when the active-workbook helper
    ''' reports a workbook, and otherwise shows the localized notification. The callback runs after
    ''' the helper has returned, not inside it.
    ''' </summary>
    Private Sub RunIfWorkbookIsActive(callback As Action)

        Using helper As New ExcelHelper

            Dim hasNoActiveWorkbook As Boolean = True

            _xlApp.UsingActiveWorkbook(Sub(wb)
                                           hasNoActiveWorkbook = False
                                       End Sub)

            If hasNoActiveWorkbook Then
                Dim noActiveWorkbook As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NoActiveWorkbook")
                Dim notificationCaption As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NotificationCaption")
                MessageBox.Show(noActiveWorkbook, notificationCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                callback()
            End If

        End Using

        ' Two collect-and-wait passes let finalizers of COM wrappers created during the callback
        ' run. This is the usual interop way to make Excel drop its references promptly; the event
        ' handlers below repeat it.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()

    End Sub

    ''' <summary>
    ''' Guard for commands that need the command worksheet in the active workbook. It has three
    ''' outcomes: no workbook shows one notification, a workbook without the sheet shows another,
    ''' and only a workbook with the sheet runs the callback, inside the active-workbook lambda.
    ''' When activateCommandSheet is True, the sheet is selected first, so it is active when the
    ''' callback starts.
    ''' </summary>
    Private Sub RunIfValidConfiguratorIsOpen(activateCommandSheet As Boolean, callback As Action)
        Using helper As New ExcelHelper

            Dim hasNoActiveWorkbook As Boolean = True

            _xlApp.UsingActiveWorkbook(
                                      Sub(wb)
                                          hasNoActiveWorkbook = False
                                          Dim hasCommandSheet As Boolean = False
                                          wb.ForEachWorksheet(Function(sheet)
                                                                  ' The name comparison ignores case under the current
                                                                  ' culture. The predicate returns False at the match
                                                                  ' and True otherwise, but hasCommandSheet records
                                                                  ' the match directly, so the outcome does not rest
                                                                  ' on how the scan treats that return value.
                                                                  If sheet.Name.Equals("SolidWorks", StringComparison.CurrentCultureIgnoreCase) Then
                                                                      If activateCommandSheet Then
                                                                          sheet.Select()
                                                                      End If
                                                                      hasCommandSheet = True
                                                                      Return False
                                                                  Else
                                                                      Return True
                                                                  End If
                                                              End Function)

                                          If hasCommandSheet Then
                                              callback.Invoke()
                                          Else
                                              Dim noCommandSheet As String = Globals.ThisAddIn.StringResource.Translate("Notifications.CommandSheetNotFound")
                                              Dim notificationCaption As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NotificationCaption")
                                              MessageBox.Show(noCommandSheet, notificationCaption, MessageBoxButton.OK, MessageBoxImage.Information)
                                          End If
                                      End Sub)

            If hasNoActiveWorkbook Then
                Dim noActiveWorkbook As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NoActiveWorkbook")
                Dim notificationCaption As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NotificationCaption")
                MessageBox.Show(noActiveWorkbook, notificationCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        End Using
        ' Same two-pass collection as RunIfWorkbookIsActive, done after the helper scope has
        ' closed.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Selects the command sheet first, then runs the standalone executable in a normal window
    ''' without waiting, so the run buttons are disabled only briefly. LinkUsingSolidWorksAddIn
    ''' decides whether the add-in route is tried.
    ''' </summary>
    Private Sub LinkFromSWButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles LinkFromSWButton.Click
        RunIfValidConfiguratorIsOpen(True, Sub() StartAutomateWorks(StandaloneAwExecutablePath, "-Mode Link", LinkUsingSolidWorksAddIn, ProcessWindowStyle.Normal, False))
    End Sub

    ''' <summary>
    ''' Selects the first worksheet of the active workbook. The flag starts True and the lambda
    ''' clears it, so a flag still True afterwards means no workbook was found, and the notification
    ''' is shown.
    ''' </summary>
    Private Sub GoToFirstPageButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles GoToFirstPageButton.Click
        Using helper As New ExcelHelper
            Dim hasActiveWorkbook As Boolean = True

            _xlApp.UsingActiveWorkbook(Sub(wb)
                                           hasActiveWorkbook = False
                                           ' The count check skips selection when the workbook
                                           ' reports no worksheets. Index 1 is the first
                                           ' worksheet.
                                           If wb.WorksheetCount > 0 Then
                                               wb.UsingWorksheet(1, Sub(sheet) sheet.Select())
                                           End If
                                       End Sub)

            If hasActiveWorkbook Then
                Dim noActiveWorkbook As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NoActiveWorkbook")
                Dim notificationCaption As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NotificationCaption")
                MessageBox.Show(noActiveWorkbook, notificationCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            GC.WaitForPendingFinalizers()

        End Using

    End Sub

    ''' <summary>
    ''' The action is entirely the guard's sheet selection, done with activateCommandSheet True. The
    ''' guard's notifications cover a missing workbook or a missing command sheet.
    ''' </summary>
    Private Sub GoToSWPageButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles GoToSWPageButton.Click
        RunIfValidConfiguratorIsOpen(True, Sub()
                                               'Empty, since excel was already activated
                                           End Sub)
    End Sub

    ''' <summary>
    ''' Both run buttons use the command-line executable in a hidden window and wait for it to exit,
    ''' so they stay disabled until that process ends. The only difference between them is the
    ''' -SelectedRowsOnly True argument. The command sheet is not activated first.
    ''' </summary>
    Private Sub RunSelectedRowsButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles RunSelectedRowsButton.Click
        RunIfValidConfiguratorIsOpen(False, Sub() StartAutomateWorks(CommandLIneAwExecutablePath, "-Mode RunConfigurator -SelectedRowsOnly True -ShowProgress", RunUsingSolidWorksAddIn, ProcessWindowStyle.Hidden, True))
    End Sub

    Private Sub RunButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles RunButton.Click
        RunIfValidConfiguratorIsOpen(False, Sub() StartAutomateWorks(CommandLIneAwExecutablePath, "-Mode RunConfigurator -ShowProgress", RunUsingSolidWorksAddIn, ProcessWindowStyle.Hidden, True))
    End Sub

    ''' <summary>
    ''' Opens the help file through the shell only when the path is non-empty and the file exists.
    ''' Otherwise the click is silently ignored.
    ''' </summary>
    Private Sub HelpButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles HelpButton.Click

        'Open Documentation
        Dim awHelpPath As String = HelpDocumentPath

        If (Not String.IsNullOrEmpty(HelpDocumentPath)) AndAlso File.Exists(HelpDocumentPath) Then
            Process.Start(awHelpPath)
        End If

    End Sub

    ''' <summary>
    ''' Job submission starts the worker executable directly, with no add-in route and no waiting,
    ''' after the command sheet check.
    ''' </summary>
    Private Sub SubmitJobButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles SubmitJobButton.Click
        RunIfValidConfiguratorIsOpen(False, Sub() StartWorker("-Mode SubmitJob"))
    End Sub

    ''' <summary>
    ''' StartAutomateWorks converts LoadAddIn's result to this enum. Only swSuccess and
    ''' swAddinAlreadyLoaded lead to a second GetAddInObject lookup. Any other value, including one
    ''' not listed here, is only written to the trace, and the code falls back to starting a
    ''' process.
    ''' </summary>
    Private Enum AddinLoadStatus As Integer
        swSuccess = 0
        swAddinNotLoaded = 1
        swAddinAlreadyLoaded = 2
        swFileNotFound = 3
        swLoadConflict = 5
        swAddinsDisabled = 4
        swRegistrationError = 6
        swLicenseError = 7
        swUnknownError = -1
    End Enum

    ''' <summary>
    ''' Runs a command either through an add-in inside the running application registered as
    ''' SldWorks.Application, or by launching path with argument. The add-in route is tried only
    ''' when addinCondition is True. It returns early only after an add-in object is obtained and
    ''' ExecuteCommand is invoked. Any other outcome there, including a COMException when no
    ''' instance is running, falls through to the process launch.
    ''' </summary>
    Private Sub StartAutomateWorks(path As String, argument As String, addinCondition As Boolean, windowStyle As ProcessWindowStyle, waitForExit As Boolean)

        If addinCondition Then

            Try

                ' GetActiveObject looks the instance up in the running object table and throws
                ' COMException when there is none; the Catch below handles that.
                Dim swApplication As Object = Marshal.GetActiveObject("SldWorks.Application")

                If swApplication IsNot Nothing Then

                    ' Late-bound InvokeMember calls need no compile-time reference to the
                    ' application's types. A Nothing result is treated as not loaded, which
                    ' triggers LoadAddIn with AwAddinPath.
                    Dim control As Object = swApplication.GetType().InvokeMember("GetAddInObject", Reflection.BindingFlags.InvokeMethod, Nothing, swApplication, New Object() {"{4307C0F5-5ABA-19A6-618C-A9D0ADAB1217}"})

                    If control Is Nothing Then

                        ' Relies on implicit conversion of the returned Object to the enum. An
                        ' empty AwAddinPath is passed here as it is.
                        Dim loadStatus As AddinLoadStatus = swApplication.GetType().InvokeMember("LoadAddIn", Reflection.BindingFlags.InvokeMethod, Nothing, swApplication, New Object() {AwAddinPath})
                        If loadStatus = AddinLoadStatus.swSuccess OrElse loadStatus = AddinLoadStatus.swAddinAlreadyLoaded Then
                            control = swApplication.GetType().InvokeMember("GetAddInObject", Reflection.BindingFlags.InvokeMethod, Nothing, swApplication, New Object() {"{4307C0F5-5ABA-19A6-618C-A9D0ADAB1217}"})
                        Else
                            Trace.WriteLine($"Failed to load add-in, result = {loadStatus}")
                        End If

                    End If

                    If control IsNot Nothing Then
                        ' ExecuteCommand receives the same argument string the executable would
                        ' get, for example -Mode Link, and no process is started afterwards.
                        control.GetType().InvokeMember("ExecuteCommand", Reflection.BindingFlags.InvokeMethod, Nothing, control, New Object() {argument})
                        Return
                    End If

                End If

            Catch ex As COMException
                ' Only COMException is caught here; other exception types are not handled in this
                ' method.
                Trace.WriteLine("Failed to run configurator using AutomateWorks Add-In.")
                ' Not running, so start process
            End Try

        End If

        ' Process.Start fails on spaces in path. Sigh.
        If Not String.IsNullOrEmpty(path) AndAlso File.Exists(path) Then

            ' The run buttons are disabled before the process starts. Each branch below re-enables
            ' them, either immediately or when the waited-on process exits.
            UpdateRunButtonControls(False)

            Dim startInfo As New ProcessStartInfo(path)
            startInfo.Arguments = argument
            startInfo.WindowStyle = windowStyle

            Dim startedProcess As Process
            startedProcess = Process.Start(startInfo)

            If waitForExit Then
                ' The UI context is captured on the calling thread before the task starts, with a
                ' new Windows Forms context as the fallback when none is installed. The re-enable
                ' call is then posted back to that thread instead of touching ribbon controls from
                ' the waiting thread.
                Dim uiContext As System.Threading.SynchronizationContext = If(System.Threading.SynchronizationContext.Current, New System.Windows.Forms.WindowsFormsSynchronizationContext())
                ' WaitForExit blocks the task's thread rather than Excel's UI thread, and the
                ' Process object is disposed there once it exits.
                Task.Factory.StartNew(Sub()
                                          startedProcess.WaitForExit()
                                          startedProcess.Dispose()
                                          uiContext.Post(Sub(state) UpdateRunButtonControls(True), Nothing)
                                      End Sub)
            Else
                ' Process.Start can return Nothing when no new process resource is started, hence
                ' the check before disposing.
                If startedProcess IsNot Nothing Then
                    startedProcess.Dispose()
                End If
                UpdateRunButtonControls(True)
            End If
        Else
            ' Reached when the path is empty or the file is missing. In the empty case the message
            ' shows a blank path.
            MessageBox.Show(String.Format("AutomateWorks exceutable was not found: {0}", path), "Failed to launch AutomateWorks", MessageBoxButton.OK, MessageBoxImage.Error)
        End If

    End Sub

    ''' <summary>
    ''' Starts the worker executable with the given arguments in a normal window, neither waiting
    ''' nor keeping the process object. A missing or empty path is ignored without any message.
    ''' </summary>
    Private Sub StartWorker(argument As String)

        ' Process.Start fails on spaces in path. Sigh.
        If Not String.IsNullOrEmpty(WorkerExecutablePath) AndAlso File.Exists(WorkerExecutablePath) Then

            Dim startInfo As New ProcessStartInfo(WorkerExecutablePath)
            startInfo.Arguments = argument
            startInfo.WindowStyle = ProcessWindowStyle.Normal

            Process.Start(startInfo)

        End If

    End Sub

#End Region

#Region "Application event handlers"

    ''' <summary>
    ''' Workbook events only refresh the ribbon: opening, creating or activating a workbook enables
    ''' all ten workbook-dependent buttons. Each handler ends with the same two-pass collection so
    ''' the wrapper for wb is released.
    ''' </summary>
    Private Sub ExcelApplication_WorkbookOpen(ByVal wb As Excel.Workbook)
        Using helper As New ExcelHelper
            Trace.WriteLine("Begin ExcelApplication_WorkbookOpen " + wb.Name)
            UpdateControls()
            Trace.WriteLine("End ExcelApplication_WorkbookOpen")
        End Using
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Sub ExcelApplication_NewWorkbook(ByVal wb As Excel.Workbook)
        Using helper As New ExcelHelper
            Trace.WriteLine("Begin ExcelApplication_NewWorkbook " + wb.Name)
            UpdateControls()
            Trace.WriteLine("End ExcelApplication_NewWorkbook")
        End Using
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Sub ExcelApplication_WorkbookActivate(ByVal wb As Excel.Workbook)
        Dim name As String
        Using helper As New ExcelHelper
            name = wb.Name
            Trace.WriteLine("Begin ExcelApplication_WorkbookActivate " + name)
            UpdateControls()
            Trace.WriteLine("End ExcelApplication_WorkbookActivate")
        End Using
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Before a workbook closes, all ten buttons are disabled. cancel is never changed, so the
    ''' close proceeds. Only a later open, new-workbook, activate or sheet-activate event enables
    ''' them again.
    ''' </summary>
    Private Sub ExcelApplication_WorkbookBeforeClose(ByVal wb As Excel.Workbook, ByRef cancel As Boolean)
        Dim name As String
        Using helper As New ExcelHelper
            name = wb.Name
            Trace.WriteLine("Begin ExcelApplication_WorkbookBeforeClose " + name)
            UpdateControls(False)
            AddSolidWorksSheetButton.Enabled = False
            Trace.WriteLine("End ExcelApplication_WorkbookBeforeClose")
        End Using
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Fires on every sheet change. Controls are enabled only from inside the active-workbook
    ''' callback, the same presence test the buttons use.
    ''' </summary>
    Private Sub ExcelApplication_SheetActivate(ByVal sh As Object)
        Using helper As New ExcelHelper
            Trace.WriteLine("Begin ExcelApplication_SheetActivate")
            _xlApp.UsingActiveWorkbook(Sub(wb) UpdateControls())
            Trace.WriteLine("End ExcelApplication_SheetActivate")
        End Using
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

#End Region

#Region "Control State Manipulation"

    ''' <summary>
    ''' Parameterless overload that enables everything. Load, the open, new and activate handlers,
    ''' and the sheet handler all use it.
    ''' </summary>
    Private Sub UpdateControls()
        Trace.WriteLine("Updating controls...")
        UpdateControls(True)
        Trace.WriteLine("Finished updating controls.")
    End Sub

    ''' <summary>
    ''' Sets the same state on all ten workbook-dependent buttons. HelpButton and SubmitJobButton
    ''' are not touched, so they stay usable with no workbook open.
    ''' </summary>
    Private Sub UpdateControls(ByVal controlsEnabled As Boolean)

        Trace.WriteLine("Updating button states, enabled = " & controlsEnabled)

        LinkFromSWButton.Enabled = controlsEnabled
        AddNewMenuButton.Enabled = controlsEnabled
        GoToFirstPageButton.Enabled = controlsEnabled
        GoToSWPageButton.Enabled = controlsEnabled
        RunSelectedRowsButton.Enabled = controlsEnabled
        RunButton.Enabled = controlsEnabled
        CopyDefaultControlButton.Enabled = controlsEnabled
        CopyXamlExtensionButton.Enabled = controlsEnabled
        CopyCellAddressButton.Enabled = controlsEnabled
        AddSolidWorksSheetButton.Enabled = controlsEnabled

        Trace.WriteLine("Finished updating button states.")

    End Sub

    ''' <summary>
    ''' Toggles only the two run buttons, which StartAutomateWorks uses to bracket a running
    ''' process. A later UpdateControls(True), for example from a sheet change, re-enables them even
    ''' while a waited-on process is still running.
    ''' </summary>
    Private Sub UpdateRunButtonControls(ByVal controlsEnabled As Boolean)

        Trace.WriteLine("Updating run button states, enabled = " & controlsEnabled)

        RunSelectedRowsButton.Enabled = controlsEnabled
        RunButton.Enabled = controlsEnabled

    End Sub

    ''' <summary>
    ''' Returns False at once when Excel is neither visible nor under user control. Otherwise it
    ''' returns True only if the active workbook has a worksheet whose name matches the command
    ''' sheet name, ignoring case. With no active workbook the flag stays False.
    ''' </summary>
    Private Function IsValidConfiguratorOpen() As Boolean
        Trace.WriteLine("Checking if configurator is open...")
        Using helper As New ExcelAdapter()
            With _xlApp
                ' And does not short-circuit, so both properties are read on every call.
                If Not .Visible And Not .UserControl Then
                    IsValidConfiguratorOpen = False
                    Exit Function
                Else
                    Dim hasCommandSheet As Boolean = False

                    .UsingActiveWorkbook(Sub(wb)
                                             wb.ForEachWorksheet(Function(sheet)
                                                                     If sheet.Name.Equals("SolidWorks", StringComparison.CurrentCultureIgnoreCase) Then
                                                                         hasCommandSheet = True
                                                                         Return False
                                                                     Else
                                                                         Return True
                                                                     End If
                                                                 End Function)
                                         End Sub)

                    IsValidConfiguratorOpen = hasCommandSheet
                End If
            End With
        End Using
    End Function

#End Region

#Region "Button Handlers"

    ''' <summary>
    ''' Adds a command sheet after the last worksheet, with six header cells in A1:F1. If the
    ''' workbook has no command sheet yet, the new sheet gets the command sheet name and each header
    ''' cell gets a defined name such as AW_COMMAND. If one exists, Nothing is passed as the name
    ''' and the headers are written without names, so the existing names are not assigned again.
    ''' </summary>
    Private Sub AddSolidWorksSheetButton_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles AddSolidWorksSheetButton.Click

        Using helper As New ExcelHelper

            Dim resources As StringResource = Globals.ThisAddIn.StringResource
            Dim hasNoActiveWorkbook As Boolean = True

            _xlApp.UsingActiveWorkbook(Sub(wb)
                                           hasNoActiveWorkbook = False

                                           Dim hasCommandSheet As Boolean = False

                                           wb.ForEachWorksheet(Function(ws)
                                                                   If ws.Name.Equals("SolidWorks", StringComparison.CurrentCultureIgnoreCase) Then
                                                                       hasCommandSheet = True
                                                                       Return False
                                                                   Else
                                                                       Return True
                                                                   End If
                                                               End Function)

                                           ' Factory for a per-cell setup action. The action
                                           ' writes the translated header, names the cell only
                                           ' when no command sheet existed, sets the column width,
                                           ' and then runs any extra formatting callback. The
                                           ' lambda captures hasCommandSheet after the scan above
                                           ' has set it.
                                           Dim addRange = Function(translationPath As String, rangeName As String, columnWidth As Integer, callback As Action(Of Excel.Range)) As Action(Of Excel.Range)
                                                              Return Sub(r As Excel.Range)
                                                                         r.Value = resources.Translate(translationPath)
                                                                         If Not hasCommandSheet Then
                                                                             r.Name = rangeName
                                                                         End If
                                                                         r.ColumnWidth = columnWidth
                                                                         If callback IsNot Nothing Then
                                                                             callback(r)
                                                                         End If
                                                                     End Sub
                                                          End Function

                                           ' Index WorksheetCount gives the last worksheet, which
                                           ' is handed to AddWorksheet as its final argument.
                                           wb.UsingWorksheet(wb.WorksheetCount,
                                                             Sub(lastSheet)
                                                                 Dim newSheetName As String = Nothing

                                                                 If Not hasCommandSheet Then
                                                                     newSheetName = "SolidWorks"
                                                                 End If

                                                                 wb.AddWorksheet(newSheetName,
                                                                                 Sub(newSheet)
                                                                                     ' Column widths are in Excel character units:
                                                                                     ' command 16, object 60, value 60 and left-aligned,
                                                                                     ' status 8, comment 30, skip 8.
                                                                                     newSheet.UsingRange("A1", addRange("CommandSheet.CommandColumnHeader", "AW_COMMAND", 16, Nothing))
                                                                                     newSheet.UsingRange("B1", addRange("CommandSheet.ObjectColumnHeader", "AW_OBJECT", 60, Nothing))
                                                                                     newSheet.UsingRange("C1", addRange("CommandSheet.ValueColumnHeader", "AW_VALUE", 60, Sub(r) r.UsingStyle(Sub(s) s.HorizontalAlignment = XlHAlign.xlHAlignLeft)))
                                                                                     newSheet.UsingRange("D1", addRange("CommandSheet.StatusColumnHeader", "AW_STATUS", 8, Nothing))
                                                                                     newSheet.UsingRange("E1", addRange("CommandSheet.CommentColumnHeader", "AW_COMMENT", 30, Nothing))
                                                                                     newSheet.UsingRange("F1", addRange("CommandSheet.SkipColumnHeader", "AW_SKIP", 8, Nothing))
                                                                                     ' Formatting is applied to row 1 as a whole, so the
                                                                                     ' bottom border, solid fill and bold text extend
                                                                                     ' across the full row, not only A1:F1.
                                                                                     newSheet.UsingRange("1:1", Sub(row)
                                                                                                                    row.UsingBorder(XlBordersIndex.xlEdgeBottom, Sub(b) b.Weight = 3)
                                                                                                                    row.UsingInterior(Sub(i)
                                                                                                                                          i.ColorIndex = 37
                                                                                                                                          i.Pattern = XlPattern.xlPatternSolid
                                                                                                                                      End Sub)
                                                                                                                    row.UsingFont(Sub(f) f.Bold = True)
                                                                                                                End Sub)
                                                                                 End Sub,
                                                                                 Nothing,
                                                                                 lastSheet)
                                                             End Sub)

                                       End Sub)

            If hasNoActiveWorkbook Then
                Dim noActiveWorkbook As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NoActiveWorkbook")
                Dim notificationCaption As String = Globals.ThisAddIn.StringResource.Translate("Notifications.NotificationCaption")
                MessageBox.Show(noActiveWorkbook, notificationCaption, MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End Using

    End Sub

#Region "Copy XAML Extension Button"

    ''' <summary>
    ''' Copies the extension string for the current selection. TryCast yields Nothing for a
    ''' selection that is not a range. An empty extension, from more than two areas or from a
    ''' multi-cell selection with no multi-cell area, leaves the clipboard unchanged.
    ''' </summary>
    Private Sub CopyXamlExtensionButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CopyXamlExtensionButton.Click
        RunIfWorkbookIsActive(Sub()
                                  Dim range As Excel.Range = TryCast(ExcelApplication.Selection, Excel.Range)
                                  If range IsNot Nothing Then
                                      Dim rangeExtension As String = GetRangeExtension(range)
                                      If Not String.IsNullOrEmpty(rangeExtension) Then
                                          Clipboard.SetText(rangeExtension)
                                      End If
                                  End If
                              End Sub)
    End Sub

#End Region

#Region "Copy Default Control Button"

    ''' <summary>
    ''' Builds control definitions for the selection and puts them on the clipboard. A Range is
    ''' handled directly. A DropDown is resolved through the string from GetDropDownLinkedRangeName,
    ''' taken as an address on the active worksheet. Any other selection type leaves
    ''' controlDefinitions empty and the clipboard untouched.
    ''' </summary>
    Private Sub CopyDefaultControlButton_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CopyDefaultControlButton.Click

        RunIfWorkbookIsActive(Sub()
                                  Dim selection As Object = _xlApp.Selection
                                  If selection Is Nothing Then
                                      Return
                                  End If
                                  Try
                                      Dim controlDefinitions As String = String.Empty
                                      ' TypeName returns the COM class name of the late-bound
                                      ' selection, so the cases compare against Excel's class
                                      ' names.
                                      Select Case TypeName(selection)
                                          Case "Range"
                                              _xlApp.UsingSelection(Sub(r) controlDefinitions = GetRangeDefaultControl(r))
                                          Case "DropDown"
                                              Dim linkedRangeAddress As String = LateBoundFunctions.GetDropDownLinkedRangeName(selection)
                                              If Not String.IsNullOrEmpty(linkedRangeAddress) Then
                                                  _xlApp.UsingActiveWorkbook(
                                                      Sub(wb)
                                                          wb.UsingActiveWorksheet(
                                                                Sub(sheet)
                                                                    sheet.UsingRange(linkedRangeAddress, Sub(r) controlDefinitions = GetRangeDefaultControl(r))
                                                                End Sub
                                                            )
                                                      End Sub
                                                  )
                                              End If
                                      End Select
                                      If Not String.IsNullOrEmpty(controlDefinitions) Then
                                          Clipboard.SetText(controlDefinitions)
                                      End If
                                  Finally
                                      ' The selection fetched at the top is released in Finally,
                                      ' so the release happens even if building the text throws.
                                      Marshal.ReleaseComObject(selection)
                                      selection = Nothing
                                  End Try
                              End Sub)

    End Sub

    ''' <summary>
    ''' Chooses a control template by the selection's shape and fills it with the extension from
    ''' GetRangeExtension and the address from GetRangeAddress. The templates are localized format
    ''' strings. More than two areas returns an empty string.
    ''' </summary>
    Private Function GetRangeDefaultControl(r As Excel.Range) As String
        Dim resultString As String = String.Empty

        If r Is Nothing Then
            Return resultString
        End If

        Dim areaCount As Integer = r.AreasCount

        If areaCount > 2 Then
            Return resultString
        End If

        Dim extensionAddress As String = GetRangeExtension(r)
        Dim rangeAddress As String = GetRangeAddress(r)

        Dim controlDefinitions As New StringBuilder

        With Globals.ThisAddIn.StringResource
            ' A single cell holding a Boolean becomes a check box built from both strings. Any
            ' other single cell, including an empty one, becomes a label with the address plus a
            ' text box with the extension.
            If r.CellsCount = 1 Then
                If r.Value IsNot Nothing AndAlso r.Value.GetType Is GetType(Boolean) Then
                    controlDefinitions.AppendLine(String.Format(.Translate("AutomateWorksTab.WpfGroup.CopyDefaultControlButton.CheckBoxDefinition"), extensionAddress, rangeAddress))
                Else
                    controlDefinitions.AppendLine(String.Format(.Translate("AutomateWorksTab.WpfGroup.CopyDefaultControlButton.TextBoxLabelDefinition"), rangeAddress))
                    controlDefinitions.AppendLine(String.Format(.Translate("AutomateWorksTab.WpfGroup.CopyDefaultControlButton.TextBoxDefinition"), extensionAddress))
                End If
            Else
                ' For multi-cell selections, rangeAddress comes from GetRangeAddress on the whole
                ' range. For one area that is the area's own address; for two areas it is the
                ' address of a single-cell area, if there is one.
                controlDefinitions.AppendLine(String.Format(.Translate("AutomateWorksTab.WpfGroup.CopyDefaultControlButton.ComboBoxLabelDefinition"), rangeAddress))
                Select Case areaCount
                    Case 1
                        controlDefinitions.AppendLine(String.Format(.Translate("AutomateWorksTab.WpfGroup.CopyDefaultControlButton.SingleSelectionComboBoxDefinition"), extensionAddress))
                    ' Two areas are expected to be a list plus a single cell, for example
                    ' Sheet1!$A$1:$A$5 and Sheet1!$C$1. The first single-cell area found, checking
                    ' area 1 and then area 2, becomes the second argument. It stays empty when
                    ' both areas have several cells.
                    Case 2
                        Dim secondRange As String = String.Empty
                        Dim collectSingleCell = Sub(targetRange As Excel.Range)
                                                    If targetRange.CellsCount = 1 Then
                                                        secondRange = GetRangeAddress(targetRange)
                                                    End If
                                                End Sub
                        r.UsingArea(1, collectSingleCell)
                        If String.IsNullOrEmpty(secondRange) Then
                            r.UsingArea(2, collectSingleCell)
                        End If
                        controlDefinitions.AppendLine(String.Format(.Translate("AutomateWorksTab.WpfGroup.CopyDefaultControlButton.DoubleSelectionComboBoxDefinition"), extensionAddress, secondRange))
                End Select
            End If
        End With

        Return controlDefinitions.ToString

    End Function

#End Region

#Region "WPF Extension Functions"

    ''' <summary>
    ''' Builds the brace string that binds to a cell or list. One cell gives the type name of its
    ''' value, or String when empty, so a number in an unnamed Sheet1 A1 gives {aw:Double
    ''' 'Sheet1!$A$1'}. Otherwise the first area with more than one cell is used with type List, and
    ''' a single-row area adds Transpose=True: B2:E2 gives {aw:List 'Sheet1!$B$2:$E$2',
    ''' Transpose=True}.
    ''' </summary>
    Private Function GetRangeExtension(r As Excel.Range) As String

        If r Is Nothing Then
            Return String.Empty
        End If

        If r.AreasCount > 2 Then
            Return String.Empty
        End If

        Dim returnType As String = String.Empty
        Dim rangeAddress As String = String.Empty
        Dim transposeRange As Boolean = False

        If r.CellsCount = 1 Then
            If r.Value Is Nothing Then
                returnType = GetType(String).Name
            Else
                returnType = r.Value.GetType.Name
            End If
            rangeAddress = GetRangeAddress(r)
        Else
            ' Each pass inspects one area. The loop stops at the first area that produced an
            ' address, so the transpose flag always describes that same area.
            For i = 1 To r.AreasCount
                r.UsingArea(i, Sub(area)
                                   If area.CellsCount > 1 Then
                                       rangeAddress = GetRangeAddress(area)
                                       If area.RowsCount = 1 And area.ColumnsCount > 1 Then
                                           transposeRange = True
                                       End If
                                   End If
                               End Sub)
                If Not String.IsNullOrEmpty(rangeAddress) Then
                    returnType = "List"
                    Exit For
                End If
            Next
        End If

        ' Both checks return empty when no area had more than one cell, for example two separate
        ' single cells.
        If String.IsNullOrEmpty(returnType) Then
            Return String.Empty
        End If

        If String.IsNullOrEmpty(rangeAddress) Then
            Return String.Empty
        End If

        Dim extensionAddress As String = String.Empty

        If transposeRange Then
            ' Doubled braces in the format string produce literal braces in the output.
            extensionAddress = String.Format("{{aw:{0} '{1}', Transpose=True}}", returnType, rangeAddress)
        Else
            extensionAddress = String.Format("{{aw:{0} '{1}'}}", returnType, rangeAddress)
        End If

        GetRangeExtension = extensionAddress

    End Function

    ''' <summary>
    ''' Returns the range's defined name when it has one, and otherwise SheetName!Address. When the
    ''' name lookup raises COMException, as Excel does for a range without a name, the
    ''' sheet-qualified address is used instead. For several areas only the first single-cell area
    ''' is reported, so A1:A5,C1 gives Sheet1!$C$1; with no single-cell area the result is empty.
    ''' </summary>
    Private Function GetRangeAddress(r As Excel.Range) As String
        Dim local = Function(range As Excel.Range)
                        Dim localAddress As String = String.Empty
                        Try
                            range.UsingName(Sub(n) localAddress = n.Name)
                        Catch ex As COMException
                            range.UsingWorksheet(Sub(ws) localAddress = String.Format("{0}!{1}", ws.Name, range.Address))
                        End Try
                        Return localAddress
                    End Function

        Dim areaCount As Integer = r.AreasCount

        If areaCount > 1 Then
            Dim address As String = String.Empty
            Dim collectSingleArea = Sub(area As Excel.Range)
                                        If area.CellsCount = 1 Then
                                            address = local(area)
                                        End If
                                    End Sub
            For i = 1 To areaCount
                r.UsingArea(i, collectSingleArea)
                If Not String.IsNullOrEmpty(address) Then
                    Exit For
                End If
            Next
            GetRangeAddress = address
            Exit Function
        End If

        GetRangeAddress = local(r)
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Copies the selection's defined name or sheet-qualified address, following the
    ''' GetRangeAddress rules. An empty result leaves the clipboard unchanged.
    ''' </summary>
    Private Sub CopyCellAddress_Click(sender As Object, e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles CopyCellAddressButton.Click
        RunIfWorkbookIsActive(Sub()
                                  ExcelApplication.UsingSelection(Sub(r)
                                                                      Dim rangeAddress As String = GetRangeAddress(r)
                                                                      If Not String.IsNullOrEmpty(rangeAddress) Then
                                                                          Clipboard.SetText(rangeAddress)
                                                                      End If
                                                                  End Sub)
                              End Sub)
    End Sub

End Class
