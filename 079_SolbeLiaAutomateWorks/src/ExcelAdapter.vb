' Wraps an Excel automation server behind IDataAdapter. StartUp, Connect and TryConnect attach to
' a running Excel or create one, record how the connection was made in _connectionState, hook
' application events and cache the Workbooks collection. The workbook methods connect or start on
' demand, reuse a native workbook that is already open where they can, and keep one Workbook
' wrapper per full file name in _workbooks. Application event handlers keep that dictionary in
' step when Excel closes or saves workbooks, and turn selection changes into SelectionChanged.
' ShutDown and Dispose release the wrappers, the cached collection and the application object;
' only ShutDown may also quit Excel, depending on the connection kind and the shared instance
' count.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports SolbeLia.Interfaces
Imports System.Diagnostics
Imports SolbeLia.Interfaces.AutomateWorks
Imports System.IO


''' <summary>
''' Implements <see cref="IDataAdapter" /> to support Excel data.
''' </summary>
Partial Public Class ExcelAdapter
    Implements IDataAdapter, IDisposable

    ''' <summary>
    ''' Win32 call that writes the id of the process owning a window handle into processId;
    ''' ProcessId passes it the handle of Excel's main window.
    ''' </summary>
    Private Declare Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef processId As Integer) As Integer

    ''' <summary>
    ''' COM error code that GetActiveObject raises when no running Excel is registered; StartUp
    ''' launches or creates Excel only on this code and rethrows any other COM error.
    ''' </summary>
    Private Const MK_E_UNAVAILABLE As Integer = -2147221021
    ''' <summary>
    ''' Shared by every adapter in the process: the constructor adds one and the first Dispose call
    ''' subtracts one. ShutDown quits a process-started Excel only when this count is exactly one.
    ''' </summary>
    Private Shared _instances As Integer = 0

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the _excel_ methods bind to whatever
    ''' application object is assigned. It is Nothing until a connection succeeds; most members
    ''' throw, connect or start Excel when it is Nothing.
    ''' </summary>
    Private WithEvents _excel As Excel.Application
    ''' <summary>
    ''' Set at the end of StartUp, Connect and TryConnect and released in ShutDown and Dispose; the
    ''' open and create methods enumerate and add workbooks through this cached collection rather
    ''' than through _excel each time.
    ''' </summary>
    Private _excelWorkbooks As Excel.Workbooks
    ''' <summary>
    ''' Read by ShutDown to choose whether and how to quit Excel; back to Disconnected after a
    ''' shutdown or a failed StartUp.
    ''' </summary>
    Private _connectionState As ConnectionState = ConnectionState.Disconnected
    ''' <summary>
    ''' Keys are full file names (FullName or the wrapper's FileName at registration time). Each
    ''' path checks ContainsKey before adding, so one file maps to one shared wrapper.
    ''' </summary>
    Private _workbooks As New Dictionary(Of String, Workbook)()

    ''' <summary>Initializes a new Excel Adapter</summary>
    Public Sub New()
        Trace.Write("New ExcelAdapter created")
        ' Counted here and undone in Dispose, so ShutDown can tell whether other adapters in the
        ' process still exist.
        _instances += 1
    End Sub
    'Use for internal classes, not public
    Friend ReadOnly Property Excel As Excel.Application
        Get
            Return Me._excel
        End Get
    End Property

    ''' <inheritdoc cref="IDataAdapter.ConnectionState"/>
    Public ReadOnly Property ConnectionState As ConnectionState Implements IDataAdapter.ConnectionState
        Get
            Return _connectionState
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether screen updating is on.
    ''' </summary>
    ''' <remarks>
    ''' Set to false to improve macro performance by disabling screen updates.
    ''' </remarks>
    ''' <exception cref="InvalidOperationException">The connection to Excel is not open.</exception>
    Public Property ScreenUpdating As Boolean
        Get
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                Return _excel.ScreenUpdating
            End If
        End Get
        Set(value As Boolean)
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                _excel.ScreenUpdating = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the application should process events. Set to false when improving macro performance by disabling processing of Excel events.
    ''' </summary>
    ''' <exception cref="InvalidOperationException">The connection to Excel is not open.</exception>
    Public Property EnableEvents As Boolean
        Get
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                Return _excel.EnableEvents
            End If
        End Get
        Set(value As Boolean)
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                _excel.EnableEvents = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Indicates whether Excel should display alerts. Set to false to prevent displaying alert dialogs.
    ''' </summary>
    ''' <exception cref="InvalidOperationException">The connection to Excel is not open.</exception>
    Public Property DisplayAlerts As Boolean
        Get
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                Return _excel.DisplayAlerts
            End If
        End Get
        Set(value As Boolean)
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                _excel.DisplayAlerts = value
            End If
        End Set
    End Property
    ''' <inheritdoc cref="IDataAdapter.EnableCalculation"/>
    Public Property EnableCalculation As Boolean Implements IDataAdapter.EnableCalculation
        Get
            ' Any mode other than manual, for example automatic or semi-automatic, reports True.
            If _excel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(value As Boolean)
            If value Then
                _excel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic
            Else
                _excel.Calculation = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual
            End If
        End Set
    End Property

    ''' <inheritdoc cref="IDataAdapter.IsVisible"/>
    Public Property IsVisible As Boolean Implements IDataAdapter.IsVisible
        Get
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            Else
                Dim result As Boolean = False
                ' The COM error code tested below is the one the code treats as a lost connection;
                ' it is turned into ConnectionLostException, and any other COM error is rethrown
                ' unchanged.
                Using New ExcelHelper
                    Try
                        result = _excel.Visible
                    Catch e As COMException
                        If e.ErrorCode = -2147023174 Then
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)
                        Else
                            Throw
                        End If
                    End Try
                End Using
                Return result
            End If
        End Get
        Set(value As Boolean)
            If _excel Is Nothing Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            End If
            Using New ExcelHelper
                Try
                    If value Then
                        _excel.Visible = True
                        ' Showing Excel also hands it to the user through UserControl; hiding it
                        ' leaves UserControl as it was.
                        _excel.UserControl = True
                    Else
                        _excel.Visible = False
                    End If
                Catch e As COMException
                    If e.ErrorCode = -2147023174 Then
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Else
                        Throw
                    End If
                End Try
            End Using
        End Set
    End Property
    ''' <inheritdoc cref="IDataAdapter.LoadAddIn"/>
    Public Sub LoadAddIn(path As Object) Implements IDataAdapter.LoadAddIn
        If Me._excel Is Nothing Then
            Throw New InvalidOperationException("Unable to load-add-in: not connected to excel.")
        End If

        ' COMAddIns.Item accepts an index or a ProgID, which is why path is typed Object.
        Dim excelAddIn = Me._excel.COMAddIns.Item(path)

        If excelAddIn Is Nothing Then
            'the addin is not installed
            Return
        End If

        ' Disconnecting and then connecting forces a reload even if the add-in is already active.
        ' A COM failure in either step is swallowed, so the caller gets no sign that the reload
        ' failed.
        Try
            excelAddIn.Connect = False
            excelAddIn.Connect = True
        Catch ex As COMException
            'ignore load-addin failures
        End Try
    End Sub

    ''' <inheritdoc cref="IDataAdapter.ShutDown"/>
    Public Sub ShutDown() Implements IDataAdapter.ShutDown
        'close all workbooks
        For Each workbook As Workbook In _workbooks.Values.ToArray()
            ' The loop walks a ToArray copy of Values because entries are removed inside it, and
            ' changing a Dictionary while enumerating its live Values would throw.
            _workbooks.Remove(workbook.FileName)
            workbook.Dispose()
        Next

        'shut down Excel
        If _excel IsNot Nothing Then
            Using New ExcelHelper
                ' The cached Workbooks collection is released before the application object it
                ' came from.
                Marshal.ReleaseComObject(_excelWorkbooks)
                _excelWorkbooks = Nothing

                Dim excel As Excel.Application
                Try
                    ' If the connection is already gone, unhooking fails with the lost-connection
                    ' code. _excel is then cleared, so the quit and release steps below are
                    ' skipped.
                    RemoveHandlers()
                Catch e As COMException
                    If e.ErrorCode = -2147023174 Then
                        'catch connection lost error
                        _excel = Nothing
                    Else
                        Throw
                    End If
                End Try

                ' The field is cleared before any quit attempt, so code running during Quit finds
                ' the adapter with no application.
                excel = _excel
                _excel = Nothing

                If excel IsNot Nothing Then
                    ' The quit policy depends on how the connection was made: a process-started
                    ' Excel and an attached instance have different rules.
                    Select Case _connectionState
                        Case ConnectionState.ConnectedViaProcess
                            Try
                                ' Quits only when this is the last adapter and Excel is still
                                ' hidden. An instance the user has made visible stays running.
                                ' Both conditions are always evaluated because the code uses And
                                ' rather than AndAlso.
                                If _instances = 1 And excel.Visible = False Then
                                    excel.Quit()
                                End If
                            Catch e As COMException
                                ' A lost connection during Quit is ignored because Excel is
                                ' already gone; other COM errors propagate.
                                If e.ErrorCode <> -2147023174 Then
                                    Throw
                                End If
                            End Try

                        Case ConnectionState.ConnectedToObject
                            Try
                                ' An attached instance is quit only if it is hidden. Alerts are
                                ' switched off first so save prompts cannot block Quit.
                                If excel.Visible = False Then
                                    excel.DisplayAlerts = False
                                    excel.Quit()
                                End If
                            Catch e As COMException
                                If e.ErrorCode <> -2147023174 Then
                                    Throw
                                End If
                            End Try
                    End Select
                    ' Releases this adapter's reference whether or not Excel was quit.
                    Marshal.ReleaseComObject(excel)
                End If
                ' Reached only when an application was connected at the start of ShutDown.
                _connectionState = ConnectionState.Disconnected
            End Using
        End If
    End Sub

    ''' <inheritdoc cref="IDataAdapter.StartUp"/>
    Public Sub StartUp(Optional ByVal startProcess As Boolean = False, Optional retries As Integer = 10) Implements IDataAdapter.StartUp
        Using New ExcelHelper
            '1. check if excel is alread open
            Try
                ' A running instance is preferred over starting a new one and is recorded as
                ' ConnectedToObject, so ShutDown will not quit it while it is visible.
                _excel = DirectCast(Marshal.GetActiveObject("Excel.Application"), Excel.Application)
                _connectionState = ConnectionState.ConnectedToObject
            Catch e As COMException
                ' Only a missing running object leads to a launch; other COM errors go to the
                ' rethrow at the end of this Catch.
                If e.ErrorCode = MK_E_UNAVAILABLE Then
                    '2. not open, start excel
                    If startProcess Then
                        'If true: Start as COM process
                        Dim excelPath = "excel.exe"

                        'Try to get the installation path from the registry
                        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\excel.exe")
                            If regKey IsNot Nothing Then
                                ' The default value of the App Paths key holds the full path to
                                ' the registered excel.exe.
                                excelPath = CStr(regKey.GetValue(Nothing))
                            End If
                        End Using

                        ' A path under WindowsApps is replaced by the excel.exe in the current
                        ' user's local WindowsApps folder.
                        If excelPath.Contains("WindowsApps") Then excelPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Microsoft\WindowsApps\excel.exe"

                        ' If the resolved path does not exist on disk, the bare executable name is
                        ' tried instead.
                        If Not File.Exists(excelPath) Then excelPath = "excel.exe" 'Use just the file name in the hope that Excel is on the users path. (Fallback)

                        Dim excelStart As New ProcessStartInfo(excelPath, "/e")

                        excelStart.WindowStyle = ProcessWindowStyle.Normal
                        ' Shell execution lets the bare "excel.exe" fallback resolve without a
                        ' full path.
                        excelStart.UseShellExecute = True

                        Try
                            Using proc As Process = Process.Start(excelStart)
                                ' Waits until Excel's message loop is idle before looking it up,
                                ' because it may not be registered as a running object yet.
                                proc.WaitForInputIdle()

                                'Activate the current process.
                                AppActivate(Process.GetCurrentProcess().Id)

                                ' Polls for the new instance up to retries times, sleeping 250 ms
                                ' and waiting for idle again after each miss. With the default of
                                ' 10, that is about 2.5 s of sleeps. If every try misses, or
                                ' retries is zero or less, _excel stays Nothing and the check
                                ' below throws ConnectionFailedException.
                                For i As Integer = 1 To retries
                                    Try
                                        _excel = DirectCast(Marshal.GetActiveObject("Excel.Application"), Excel.Application)
                                        Exit For
                                    Catch comerr As COMException
                                        If comerr.ErrorCode = MK_E_UNAVAILABLE Then
                                            Trace.TraceInformation("Failed to connect to excel, retrying...")
                                            Threading.Thread.Sleep(250)
                                            proc.WaitForInputIdle()
                                        Else
                                            Throw
                                        End If
                                    End Try
                                Next
                            End Using
                        Catch ex As Exception
                            ' Any failure to start or reach the process, including a
                            ' non-MK_E_UNAVAILABLE COM error from the loop, becomes
                            ' ConnectionFailedException without the original exception attached.
                            Throw New ConnectionFailedException("Failed to start Excel.")
                        End Try

                    Else
                        '3. Create excel as in process component
                        _excel = New Excel.ApplicationClass
                        ' The created instance starts hidden, which lets ShutDown quit it later
                        ' under the ConnectedViaProcess rules.
                        _excel.Visible = False
                        _excel.UserControl = True 'Invisible but not user-contolled will automatically quit
                    End If

                    ' Both the launched process and the created instance are marked
                    ' ConnectedViaProcess, which makes them candidates for Quit in ShutDown.
                    _connectionState = ConnectionState.ConnectedViaProcess
                Else
                    Throw
                End If
            End Try

            'Check how connection is if open
            If _excel Is Nothing Then
                ' Reached when the launch polling ran out of retries without finding the
                ' application.
                _connectionState = ConnectionState.Disconnected
                'connection failed
                Throw New ConnectionFailedException("Connecting to Excel failed.")
            End If

            ' Event handlers are attached before the Workbooks collection is cached; both need a
            ' non-Nothing _excel.
            AddHandlers()

            _excelWorkbooks = _excel.Workbooks
        End Using
    End Sub
    ''' <inheritdoc cref="IDataAdapter.TryConnect"/>
    Public Function TryConnect() As Boolean Implements IDataAdapter.TryConnect
        Using New ExcelHelper
            'attempt to connect to a running application instance
            Try
                ' Only attaches to a running instance and never starts one. On failure, _excel and
                ' _connectionState keep their previous values.
                _excel = DirectCast(Marshal.GetActiveObject("Excel.Application"), Excel.Application)
                _connectionState = ConnectionState.ConnectedToObject

                AddHandlers()

                _excelWorkbooks = _excel.Workbooks

                Return True
            Catch e As COMException
                'connection failed
                Return False
            End Try
        End Using
    End Function

    ''' <inheritdoc cref="IDataAdapter.Connect"/>
    Public Sub Connect() Implements IDataAdapter.Connect
        Using New ExcelHelper
            'get a running instance of Excel
            Try
                ' Same steps as TryConnect, but a failure raises ConnectionFailedException
                ' wrapping the COM error instead of returning False.
                _excel = CType(Marshal.GetActiveObject("Excel.Application"), Excel.Application)
                _connectionState = ConnectionState.ConnectedToObject

                AddHandlers()

                _excelWorkbooks = _excel.Workbooks
            Catch e As COMException
                'connection failed
                Throw New ConnectionFailedException("Connecting to Excel failed.", e)
            End Try
        End Using
    End Sub

    ''' <inheritdoc cref="IDataAdapter.GetActiveWorkbook"/>
    Public Function GetActiveWorkbook() As IWorkbook Implements IDataAdapter.GetActiveWorkbook
        If Me._excel Is Nothing Then
            ' Only attaches to a running Excel; when none is running, Connect throws and no
            ' instance is started.
            Connect()
        End If

        Dim workbook As Excel.Workbook

        Using New ExcelHelper
            Try
                ' ActiveWorkbook is Nothing when Excel has no workbook open, and Nothing is
                ' returned to the caller.
                workbook = _excel.ActiveWorkbook

                If workbook Is Nothing Then
                    Return Nothing
                End If
            Catch e As COMException
                Select Case e.ErrorCode
                    Case -2147023174
                        'Connection to Excel lost
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Case Else
                        Throw
                End Select
            End Try
        End Using

        If workbook Is Nothing Then
            Return Nothing
        End If

        Dim fileName As String = workbook.FullName
        ' A wrapper is always built, then disposed if one is already registered under this full
        ' name. Repeated calls therefore return the same wrapper instance. False is passed for the
        ' flag that GetWorkbook sets as deleteRequired.
        Dim adapter As New Workbook(Me, workbook, False)

        If _workbooks.ContainsKey(fileName) Then
            adapter.Dispose()
            Return _workbooks(fileName)
        Else
            ' The Closed handler drops the entry when the wrapper reports that it closed.
            AddHandler adapter.Closed, AddressOf WorkbookClosedHandler
            _workbooks.Add(fileName, adapter)
            Return adapter
        End If
    End Function

    ''' <inheritdoc cref="IDataAdapter.GetWorkbook"/>
    Public Function GetWorkbook(fileName As String) As IWorkbook Implements IDataAdapter.GetWorkbook
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("fileName is null or empty.")
        End If

        If Not IO.File.Exists(fileName) Then
            Throw New IO.FileNotFoundException(String.Format("File not found: {0}", fileName), fileName)
        End If

        ' The cache hit needs fileName spelled exactly as the stored FullName, because the lookup
        ' is an exact string comparison.
        If _workbooks.ContainsKey(fileName) Then
            Return _workbooks(fileName)
        End If

        If _excel Is Nothing Then
            ' StartUp(False) attaches to a running Excel or creates a hidden instance; it does not
            ' launch the executable.
            StartUp(False)
        End If

        ' Throws WorkbookAlreadyOpenedFromDifferentLocationException before anything is opened if
        ' a workbook with the same file name is loaded from another folder.
        VerifyDuplicateWorkbook(fileName)

        Dim deleteRequired As Boolean
        Dim excelWorkbook As Excel.Workbook = Nothing

        Using New ExcelHelper
            Try
                ' Scans the open native workbooks; each one that does not match is released at
                ' once, and the first match is kept as the result.
                For Each workbook As Excel.Workbook In _excelWorkbooks
                    If workbook.FullName = fileName Then
                        excelWorkbook = workbook
                        Exit For
                    Else
                        Marshal.ReleaseComObject(workbook)
                    End If
                Next

                If excelWorkbook Is Nothing Then
                    ' Open is retried up to five times with a 500 ms pause while Excel reports the
                    ' file access error code. If all five attempts fail that way, excelWorkbook
                    ' stays Nothing and the method returns Nothing.
                    For i As Integer = 1 To 5
                        Try
                            excelWorkbook = _excelWorkbooks.Open(fileName)
                            ' Set only when this adapter opened the file itself; a workbook that
                            ' was already open gets False.
                            deleteRequired = True
                            Exit For
                        Catch e As COMException
                            If e.ErrorCode = &H800AC472 Then
                                'Excel file access error.
                                Threading.Thread.Sleep(500)
                            Else
                                Throw
                            End If
                        End Try
                    Next
                End If
            Catch e As COMException
                Select Case e.ErrorCode
                    Case -2147023174
                        'Connection to Excel lost
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Case Else
                        Throw
                End Select
            End Try
        End Using

        If excelWorkbook Is Nothing Then
            Return Nothing
        End If

        Dim adapter As New Workbook(Me, excelWorkbook, deleteRequired)

        ' Checked again because the dictionary is keyed by the same string and a wrapper may
        ' already exist for it.
        If _workbooks.ContainsKey(fileName) Then
            adapter.Dispose()
            Return _workbooks(fileName)
        Else
            AddHandler adapter.Closed, AddressOf WorkbookClosedHandler
            _workbooks.Add(fileName, adapter)
            Return adapter
        End If
    End Function

    ''' <inheritdoc cref="IDataAdapter.CreateWorkbook"/>
    Public Function CreateWorkbook() As IWorkbook Implements IDataAdapter.CreateWorkbook
        If _excel Is Nothing Then
            StartUp()
        End If

        Dim workbook As Workbook = Nothing

        Using New ExcelHelper
            Try
                ' New blank workbook, keyed by the wrapper's FileName. Dictionary.Add throws
                ' ArgumentException if that key is already present.
                Dim excelWorkbook As Excel.Workbook = _excelWorkbooks.Add()
                workbook = New Workbook(Me, excelWorkbook, False)

                If workbook IsNot Nothing Then
                    _workbooks.Add(workbook.FileName, workbook)
                End If
            Catch e As COMException
                Select Case e.ErrorCode
                    Case -2147023174
                        'Connection to Excel lost
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Case Else
                        Throw
                End Select
            End Try
        End Using

        Return workbook
    End Function

    ''' <inheritdoc cref="IDataAdapter.CreateWorkbook(String)"/>
    Public Function CreateWorkbook(templateName As String) As IWorkbook Implements IDataAdapter.CreateWorkbook
        If String.IsNullOrEmpty(templateName) Then
            Throw New ArgumentException("templateName is null or empty.")
        End If

        If Not IO.File.Exists(templateName) Then
            Throw New IO.FileNotFoundException(String.Format("Template file not found: {0}", templateName), templateName)
        End If

        If _excel Is Nothing Then
            StartUp()
        End If

        Dim workbook As Workbook = Nothing

        Using New ExcelHelper
            Try
                ' Workbooks.Add given a file path creates a new workbook based on that template;
                ' the template file itself is not opened for editing.
                Dim excelWorkbook As Excel.Workbook = _excelWorkbooks.Add(templateName)
                workbook = New Workbook(Me, excelWorkbook, False)

                If workbook IsNot Nothing Then
                    _workbooks.Add(workbook.FileName, workbook)
                End If
            Catch e As COMException
                Select Case e.ErrorCode
                    Case -2147023174
                        'Connection to Excel lost
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Case Else
                        Throw
                End Select
            End Try
        End Using

        Return workbook
    End Function

    ''' <inheritdoc cref="IDataAdapter.OpenWorkbook"/>
    Public Function OpenWorkbook(ByVal fileName As String, ByVal openAsReadOnly As Boolean) As IWorkbook Implements IDataAdapter.OpenWorkbook
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("fileName is null or empty.")
        End If

        If Not IO.File.Exists(fileName) Then
            Throw New IO.FileNotFoundException(String.Format("Workbook not found: {0}", fileName), fileName)
        End If

        If _excel Is Nothing Then
            StartUp()
        End If

        Dim deleteRequired As Boolean
        Dim excelWorkbook As Excel.Workbook = Nothing

        Using New ExcelHelper
            Try
                ' Runs inside the Try here, so a lost connection during the duplicate check is
                ' reported as ConnectionLostException.
                VerifyDuplicateWorkbook(fileName)

                For Each workbook As Excel.Workbook In _excelWorkbooks
                    If workbook.FullName = fileName Then
                        excelWorkbook = workbook
                        Exit For
                    Else
                        Marshal.ReleaseComObject(workbook)
                    End If
                Next

                If excelWorkbook Is Nothing Then
                    For i As Integer = 1 To 5
                        Try
                            ' openAsReadOnly applies only when this call opens the file; a
                            ' workbook already open in Excel is returned in whatever mode it has.
                            excelWorkbook = _excelWorkbooks.Open(fileName, ReadOnly:=openAsReadOnly)
                            deleteRequired = True
                            Exit For
                        Catch e As COMException
                            If e.ErrorCode = &H800AC472 Then
                                'Excel file access error.
                                Threading.Thread.Sleep(500)
                            Else
                                Throw
                            End If
                        End Try
                    Next
                End If
            Catch e As COMException
                Select Case e.ErrorCode
                    Case -2147023174
                        'Connection to Excel lost
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Case Else
                        Throw
                End Select
            End Try
        End Using

        If excelWorkbook Is Nothing Then
            Return Nothing
        End If

        Dim adapter As New Workbook(Me, excelWorkbook, deleteRequired)

        If _workbooks.ContainsKey(fileName) Then
            adapter.Dispose()
            Return _workbooks(fileName)
        Else
            AddHandler adapter.Closed, AddressOf WorkbookClosedHandler
            _workbooks.Add(fileName, adapter)
            Return adapter
        End If
    End Function

    ''' <summary>
    ''' Walks the native collection by 1-based index. A short-lived wrapper is built for each
    ''' workbook only to read LocalPath, and is disposed at once.
    ''' </summary>
    Private Sub VerifyDuplicateWorkbook(fileName As String)
        Using New ExcelHelper
            For i As Integer = 1 To _excelWorkbooks.Count
                Dim excelWorkbook As Excel.Workbook = _excelWorkbooks(i)
                Dim openFileName As String

                Using ws As New Workbook(Me, excelWorkbook, False)
                    openFileName = ws.LocalPath
                End Using

                excelWorkbook = Nothing

                Dim f1 As String = Path.GetFileName(openFileName)
                Dim f2 As String = Path.GetFileName(fileName)

                ' Example: with C:\a\Report.xlsx open, a request for D:\b\Report.xlsx matches on
                ' file name but differs in folder and throws; a request for C:\a\Report.xlsx
                ' passes. Both comparisons are case-sensitive string equality.
                If f1 = f2 Then
                    If Path.GetDirectoryName(openFileName) <> Path.GetDirectoryName(fileName) Then
                        Throw New WorkbookAlreadyOpenedFromDifferentLocationException(String.Format("Workbook {0} is already loaded from a different location.", f1), fileName, openFileName)
                    End If
                End If
            Next
        End Using
    End Sub

    Private Sub WorkbookClosedHandler(sender As Object, e As EventArgs)
        Dim workbook As Workbook = DirectCast(sender, Workbook)

        ' Removal uses the wrapper's current FileName, which the save-as handler keeps in step
        ' with the dictionary key.
        If _workbooks.ContainsKey(workbook.FileName) Then
            _workbooks.Remove(workbook.FileName)
        End If
    End Sub

    Private Sub _excel_WorkbookBeforeClose(nativeWorkbook As Excel.Workbook, ByRef cancel As Boolean) Handles _excel.WorkbookBeforeClose
        ' Runs before Excel closes the workbook. The wrapper is disposed and unregistered while
        ' the native object is still valid, and cancel is left alone so the close goes ahead.
        Dim fileName As String = nativeWorkbook.FullName
        If _workbooks.ContainsKey(fileName) Then
            _workbooks(fileName).Dispose()
            _workbooks.Remove(fileName)
        End If
    End Sub

    Private Sub _excel_WorkbookBeforeSave(nativeWorkbook As Excel.Workbook, ByVal saveAsUI As Boolean, ByRef cancel As Boolean) Handles _excel.WorkbookBeforeSave
        Trace.WriteLine("Workbook saving")
        cancel = False

        Using New ExcelHelper
            ' Events are off while the save-as dialog runs, so the save it performs does not
            ' re-enter this handler. Finally turns them back on even if the dialog throws, and
            ' always sets True regardless of the earlier value.
            Me._excel.EnableEvents = False
            Try
                ' Only Save As is taken over. For a plain save, cancel stays False and Excel saves
                ' normally.
                If saveAsUI Then
                    Dim fileName As String = nativeWorkbook.FullName
                    If _excel.Dialogs(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogSaveAs).Show() Then
                        Dim newFileName = nativeWorkbook.FullName
                        If _workbooks.ContainsKey(fileName) Then
                            Dim workbook = _workbooks(fileName)
                            ' Updates the wrapper's name, moves it from the old key to the new
                            ' one, and only then notifies listeners, so they see a consistent
                            ' dictionary.
                            workbook.SetFileName(newFileName)
                            _workbooks.Remove(fileName)
                            _workbooks.Add(newFileName, workbook)
                            workbook.NotifyFileNameChanged()
                        End If
                    End If
                    ' Excel's own save is cancelled whether or not the user confirmed the dialog,
                    ' because the dialog has already saved on confirmation.
                    cancel = True
                End If
            Finally
                Me._excel.EnableEvents = True
            End Try
        End Using
    End Sub

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            ' Guarded by disposedValue, so repeated Dispose calls decrement the shared count only
            ' once.
            _instances -= 1
            Try
                ' Unlike ShutDown, this only disposes wrappers and releases COM references. It
                ' never quits Excel, and any COMException on the way is swallowed.
                For Each workbook As Workbook In _workbooks.Values.ToArray()
                    workbook.Dispose()
                Next

                _workbooks.Clear()

                If _excel IsNot Nothing Then
                    Using New ExcelHelper
                        Marshal.ReleaseComObject(_excelWorkbooks)
                        _excelWorkbooks = Nothing

                        Dim excel As Excel.Application
                        Try
                            RemoveHandlers()
                        Catch e As COMException
                            If e.ErrorCode = -2147023174 Then
                                'catch connection lost error
                                _excel = Nothing
                            Else
                                Throw
                            End If
                        End Try

                        excel = _excel
                        _excel = Nothing

                        If excel IsNot Nothing Then
                            Marshal.ReleaseComObject(excel)
                        End If
                    End Using
                End If
            Catch e As COMException
                ' ignore exceptions 
            End Try
        End If
        ' Set even when an exception was swallowed above, so a second Dispose does nothing.
        disposedValue = True
    End Sub

    ''' <summary>
    ''' Releases all resources used by this adapter.
    ''' </summary>
    ''' <filterpriority>2</filterpriority>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Standard dispose pattern: cleanup has run, so finalization of this object is skipped.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <inheritdoc cref="IDataAdapter.RunMacro(String, Object)"/>
    Public Sub RunMacro(methodName As String, argument As Object) Implements IDataAdapter.RunMacro
        ' Forwards to Application.Run, which runs the named macro with argument as its single
        ' parameter.
        Me._excel.Run(methodName, argument)
    End Sub

    ''' <inheritdoc cref="IDataAdapter.RunMacro(String)"/>
    Public Sub RunMacro(methodName As String) Implements IDataAdapter.RunMacro
        Me._excel.Run(methodName)
    End Sub
    ''' <summary>
    ''' Occurs when the selection changes in an Excel worksheet.
    ''' </summary>
    Public Event SelectionChanged As EventHandler(Of WorkbookSelectionChangedEventArgs) Implements IDataAdapter.SelectionChanged

    ''' <summary>
    ''' Builds the event data from Target, the selected range, rather than from Sh.
    ''' </summary>
    Private Sub _excel_SheetSelectionChange(Sh As Object, Target As Excel.Range) Handles _excel.SheetSelectionChange
        Trace.WriteLine("Excel selection changed", Me.[GetType]().Name)

        'From event sender (Object Sh) cannot get navite workbook, so to make sure who selection cahnged we get selectd workbook from range event Target
        Dim activeSheet As Excel.Worksheet = Target.Worksheet
        ' A worksheet's Parent is its workbook, which gives the full name used below.
        Dim nativeWorkbook As Excel.Workbook = DirectCast(activeSheet.[Parent], Excel.Workbook)

        Dim selectionInfo As New WorkbookSelectionInfo()

        selectionInfo.WorksheetName = activeSheet.Name

        selectionInfo.Column = Target.Column
        selectionInfo.Row = Target.Row
        selectionInfo.Rows = Target.RowsCount()
        selectionInfo.Columns = Target.ColumnsCount()

        selectionInfo.Address = Target.[Address]()

        ' The workbook is identified by FullName, the same key style as _workbooks, so subscribers
        ' can match it to a wrapper.
        Dim args As New WorkbookSelectionChangedEventArgs(nativeWorkbook.FullName, selectionInfo)
        OnSelectionChanged(args)
    End Sub

    Protected Sub OnSelectionChanged(e As WorkbookSelectionChangedEventArgs)
        RaiseEvent SelectionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Enumerates all Excel workbooks loaded in Excel.
    ''' </summary>
    Public Sub EnumerateWorkbooks(ByVal callback As IDataAdapter.WorkbookDelegate) Implements IDataAdapter.EnumerateWorkbooks
        Dim excelWorkbook As Excel.Workbook = Nothing
        ' The active workbook is read once before the loop; active is set by comparing full names.
        Dim activeWorkbook As Excel.Workbook = _excel.ActiveWorkbook
        ' Enumerates through the Excel property; each native workbook is released right after its
        ' callback, so the callback only receives the full name and the active flag.
        For Each excelWorkbook In Excel.Workbooks
            Dim active As Boolean

            active = activeWorkbook IsNot Nothing AndAlso excelWorkbook.FullName = activeWorkbook.FullName

            callback(excelWorkbook.FullName, active)
            Marshal.ReleaseComObject(excelWorkbook)
        Next

        If activeWorkbook IsNot Nothing Then
            Marshal.ReleaseComObject(activeWorkbook)
        End If
    End Sub

    ''' <inheritdoc cref="IDataAdapter.ProcessId"/>
    Public ReadOnly Property ProcessId As Integer Implements IDataAdapter.ProcessId
        Get
            ' Excel's Hwnd is wrapped in an IntPtr. The API writes the process id through the
            ' ByRef argument into the property's implicit return variable, which is then returned.
            GetWindowThreadProcessId(New IntPtr(_excel.Hwnd), ProcessId)
            Return ProcessId
        End Get
    End Property
End Class
