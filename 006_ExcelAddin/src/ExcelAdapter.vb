' Wraps a single Excel automation connection and keeps a dictionary of Workbook wrappers keyed by
' file name. StartUp attaches to a running Excel or launches a hidden one, and GetWorkbook,
' CreateWorkbook and OpenWorkbook call it lazily when no connection exists before going through
' the cached Workbooks collection and registering each new wrapper. Excel's WorkbookBeforeClose
' and WorkbookBeforeSave events, plus a wrapper's Closed event, keep the dictionary in step with
' Excel. ShutDown and Dispose release the wrappers and the COM references, and only ShutDown may
' quit Excel. COM errors carrying the server-unavailable code are turned into
' ConnectionLostException.
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.Office.Interop
Partial Public Class ExcelAdapter
    Implements IDisposable
    ''' <summary>
    ''' Counts live adapters across the process: it is incremented in New and decremented once in
    ''' Dispose. ShutDown reads it so that Excel is quit only while a single adapter exists.
    ''' </summary>
    Private Shared _instances As Integer = 0
    ''' <summary>
    ''' Nothing until StartUp assigns it and after teardown clears it. StartUp calls AddHandlers
    ''' once it is set, and teardown calls RemoveHandlers before it is released.
    ''' </summary>
    Private WithEvents _excel As Excel.Application
    ''' <summary>
    ''' Fetched once in StartUp. Every lookup, Add and Open goes through it, and teardown releases
    ''' it before the application object it came from.
    ''' </summary>
    Private _excelWorkbooks As Excel.Workbooks
    ''' <summary>
    ''' Records how the connection was made. ShutDown considers quitting Excel only for
    ''' ConnectedToNewInstance, so an instance that was already running is left alone.
    ''' </summary>
    Private _connectionState As ConnectionState = ConnectionState.Disconnected
    ''' <summary>
    ''' Registered wrappers keyed by file name. Repeated requests for the same file return one
    ''' wrapper. The default comparer makes keys exact and case-sensitive.
    ''' </summary>
    Private _workbooks As New Dictionary(Of String, Workbook)
    Private disposedValue As Boolean
    Public Sub New()
        Trace.Write("New ExcelAdapter created")
        ' No connection is made here; StartUp runs lazily on the first workbook request.
        _instances = _instances + 1
    End Sub
#Region "Public"
    ''' <summary>
    ''' Exposes the raw application to the rest of the assembly; it is Nothing before StartUp and
    ''' after ShutDown or Dispose.
    ''' </summary>
    Friend ReadOnly Property Excel() As Excel.Application
        Get
            Return _excel
        End Get
    End Property
    Public ReadOnly Property ConnectionState() As ConnectionState
        Get
            Return _connectionState
        End Get
    End Property
    ''' <summary>
    ''' Both get and set need an open connection, otherwise they throw InvalidOperationException.
    ''' Showing Excel also sets UserControl, while hiding it leaves UserControl as it was.
    ''' </summary>
    Public Property IsVisible() As Boolean
        Get
            If (_excel Is Nothing) Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            End If
            Dim visible As Boolean = False
            Using helper As New ExcelHelper
                Try
                    visible = _excel.Visible
                Catch ex As COMException
                    ' Only the server-unavailable code becomes ConnectionLostException; any other
                    ' COM error is rethrown unchanged.
                    Select Case ex.ErrorCode
                        Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
            Return visible
        End Get
        Set(ByVal value As Boolean)
            If (_excel Is Nothing) Then
                Throw New InvalidOperationException("Connection to Excel is not open.")
            End If
            Using helper As New ExcelHelper()
                Try
                    If (value) Then
                        _excel.Visible = True
                        _excel.UserControl = True
                    Else
                        _excel.Visible = False
                    End If
                Catch ex As COMException
                    Select Case ex.ErrorCode
                        Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End Set
    End Property
    ''' <summary>
    ''' Disposes and unregisters every wrapper, then detaches from Excel. The loop runs over a
    ''' ToArray copy because it removes entries from _workbooks while iterating. _instances is not
    ''' touched, so a later workbook request can call StartUp again.
    ''' </summary>
    Public Sub ShutDown()
        For Each wb As Workbook In _workbooks.Values.ToArray()
            _workbooks.Remove(wb.FileName)
            wb.Dispose()
        Next
        If (Not _excel Is Nothing) Then
            Using helper As New ExcelHelper
                ' The Workbooks collection is released before the application object it belongs
                ' to.
                Marshal.ReleaseComObject(_excelWorkbooks)
                _excelWorkbooks = Nothing
                Dim excelApp As Excel.Application
                Try
                    ' If Excel is already gone, removing handlers fails with server-unavailable.
                    ' Clearing _excel then skips the Quit and release steps, but the state is
                    ' still reset to Disconnected below.
                    RemoveHandlers()
                Catch ex As COMException
                    Select Case ex.ErrorCode
                        Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                            _excel = Nothing
                        Case Else
                            Throw
                    End Select
                End Try
                ' The field is cleared before Quit and release, so the adapter already reports no
                ' connection while the object is being torn down.
                excelApp = _excel
                _excel = Nothing
                If Not excelApp Is Nothing Then
                    Select Case _connectionState
                        Case ConnectionState.ConnectedToNewInstance
                            Try
                                ' Quits only if this adapter launched Excel, it is the only
                                ' adapter, and Excel is still hidden; an instance made visible is
                                ' left for the user. For example, with two adapters alive
                                ' _instances is 2 and Excel keeps running. A server-unavailable
                                ' error here means Excel has already exited, and it is ignored.
                                If (_instances = 1) And
                                    Not excelApp.Visible Then
                                    excelApp.Quit()
                                End If
                            Catch ex As COMException
                                Select Case ex.ErrorCode
                                    Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                                    Case Else
                                        Throw
                                End Select
                            End Try
                    End Select
                    Marshal.ReleaseComObject(excelApp)
                End If
                _connectionState = ConnectionState.Disconnected
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Tries to attach to a running Excel first. On any failure it creates a new instance from the
    ''' CLSID, hidden and with UserControl set. The first exception is kept only as the inner
    ''' exception if no application object results, and an exception from CreateInstance itself
    ''' propagates directly. Handlers are added and Workbooks is cached only once a connection
    ''' exists.
    ''' </summary>
    Public Sub StartUp()
        Using eh As New ExcelHelper
            Dim ex As Exception = Nothing
            'Try to connect to an already running instance
            Try
                _excel = Marshal.GetActiveObject("Excel.Application")
                _connectionState = ConnectionState.ConnectedToRunningInstance
            Catch getObjectException As Exception
                ex = getObjectException
                'Failed - create a new instance
                _excel = Activator.CreateInstance(Marshal.GetTypeFromCLSID(New Guid("00024500-0000-0000-C000-000000000046")))
                _excel.Visible = False
                _excel.UserControl = True
                _connectionState = ConnectionState.ConnectedToNewInstance
            End Try
            If (_excel Is Nothing) Then
                Throw New ConnectionFailedException("Connecting to Excel failed.", ex)
            End If
            AddHandlers()
            _excelWorkbooks = _excel.Workbooks
        End Using
    End Sub
    ''' <summary>
    ''' The argument and file-existence checks run before any connection is made. The method returns
    ''' a registered wrapper first, then an open Excel workbook whose FullName equals fileName
    ''' exactly, and opens the file only if neither exists.
    ''' </summary>
    Public Function GetWorkbook(ByVal fileName As String) As Workbook
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("fileName is null or empty.")
        End If
        If Not File.Exists(fileName) Then
            Throw New FileNotFoundException(String.Format("File not found: {0}", fileName), fileName)
        End If
        If _workbooks.ContainsKey(fileName) Then
            Return _workbooks(fileName)
        End If
        If _excel Is Nothing Then
            'Create a connection to excel
            StartUp()
        End If

        ' Rejects the request before any workbook is opened if Excel already holds a same-named
        ' workbook from another folder.
        VerifyDuplicateWorkbook(fileName)

        Dim loadReadOnly As Boolean
        Dim nativeWorkbook As Excel.Workbook = Nothing
        Using helper As New ExcelHelper
            Try
                ' Non-matching workbooks from the enumeration are released at once so their COM
                ' references do not accumulate. The match is kept and handed to the wrapper.
                For Each wb As Excel.Workbook In _excelWorkbooks
                    If wb.FullName = fileName Then
                        nativeWorkbook = wb
                        Exit For
                    Else
                        Marshal.ReleaseComObject(wb)
                    End If
                Next
                If nativeWorkbook Is Nothing Then
                    ' Open is tried up to five times, sleeping 500 ms after each failure with that
                    ' one COM code; any other error propagates at once. If all five attempts fail
                    ' with that code, nativeWorkbook stays Nothing and the method returns Nothing
                    ' instead of throwing. loadReadOnly is True only when the file was opened
                    ' here, and False when an already-open workbook was reused.
                    For i As Integer = 1 To 5
                        Try
                            nativeWorkbook = _excelWorkbooks.Open(fileName)
                            loadReadOnly = True
                            Exit For
                        Catch ex As COMException
                            If ex.ErrorCode = &H800AC472 Then
                                'Wait a little before retrying
                                Threading.Thread.Sleep(500)
                            Else
                                Throw
                            End If
                        End Try
                    Next
                End If
            Catch ex As COMException
                ' Catches COM errors from both the enumeration and the Open loop, converting
                ' server-unavailable into ConnectionLostException.
                Select Case ex.ErrorCode
                    Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
        If (nativeWorkbook Is Nothing) Then
            Return Nothing
        Else
            Dim wb As New Workbook(Me, nativeWorkbook, loadReadOnly)
            ' The Closed subscription lets WorkbookClosedHandler drop the entry later. The entry
            ' is keyed by the caller's fileName, while the handler looks it up by wb.FileName.
            AddHandler wb.Closed, AddressOf WorkbookClosedHandler
            _workbooks.Add(fileName, wb)
            Return wb
        End If
    End Function
    ''' <summary>
    ''' Adds a blank workbook and registers it under the name the wrapper reports. If a wrapper is
    ''' already registered under that name, Dictionary.Add throws ArgumentException. No Closed
    ''' handler is attached here, so removal relies on WorkbookBeforeClose.
    ''' </summary>
    Public Function CreateWorkbook() As Workbook
        If (_excel Is Nothing) Then
            'Create a connection to excel
            StartUp()
        End If
        Dim wb As Workbook = Nothing
        Using helper As New ExcelHelper
            Try
                Dim nativeWorkbook As Excel.Workbook = _excelWorkbooks.Add()
                wb = New Workbook(Me, nativeWorkbook, False)
                If Not wb Is Nothing Then
                    _workbooks.Add(wb.FileName, wb)
                End If
            Catch ex As COMException
                Select Case ex.ErrorCode
                    Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
        Return wb
    End Function
    ''' <summary>
    ''' Works like the parameterless overload, except that Excel builds the workbook from the
    ''' template file, which must exist on disk first.
    ''' </summary>
    Public Function CreateWorkbook(ByVal templateName As String) As Workbook
        If String.IsNullOrEmpty(templateName) Then
            Throw New ArgumentException("templateName is null or empty.")
        End If
        If Not File.Exists(templateName) Then
            Throw New FileNotFoundException(String.Format("Template file not found: {0}", templateName), templateName)
        End If

        If (_excel Is Nothing) Then
            'Create a connection to excel
            StartUp()
        End If

        Dim wb As Workbook = Nothing
        Using helper As New ExcelHelper
            Try
                Dim nativeWorkbook As Excel.Workbook = _excelWorkbooks.Add(templateName)
                wb = New Workbook(Me, nativeWorkbook, False)
                If Not wb Is Nothing Then
                    _workbooks.Add(wb.FileName, wb)
                End If
            Catch ex As COMException
                Select Case ex.ErrorCode
                    Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
        Return wb
    End Function
    ''' <summary>
    ''' Opens the file even if it is already registered. If a wrapper with the same FileName exists,
    ''' the new wrapper is disposed and the existing one is returned, so callers get the registered
    ''' instance. openAsReadOnly is passed to Excel's Open, while the wrapper is always built with
    ''' False.
    ''' </summary>
    Public Function OpenWorkbook(ByVal fileName As String, ByVal openAsReadOnly As Boolean) As Workbook
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("fileName is null or empty.")
        End If
        If Not System.IO.File.Exists(fileName) Then
            Throw New FileNotFoundException(String.Format("Workbook not found: {0}", fileName), fileName)
        End If

        If (_excel Is Nothing) Then
            'Create a connection to excel
            StartUp()
        End If

        Dim wb As Workbook = Nothing
        Using helper As New ExcelHelper
            Try
                ' Runs before Open, so a same-named file from another folder is rejected instead
                ' of being handed to Excel.
                VerifyDuplicateWorkbook(fileName)
                Dim nativeWorkbook As Excel.Workbook = _excelWorkbooks.Open(fileName, ReadOnly:=openAsReadOnly)
                wb = New Workbook(Me, nativeWorkbook, False)
                If _workbooks.ContainsKey(wb.FileName) Then
                    Dim existingWb As Workbook = _workbooks(wb.FileName)
                    wb.Dispose()
                    wb = existingWb
                Else
                    _workbooks.Add(wb.FileName, wb)
                End If
            Catch ex As COMException
                Select Case ex.ErrorCode
                    Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
        Return wb
    End Function
#End Region

#Region "Private"
    ''' <summary>
    ''' Compares the file name part first, then the directory, both case-sensitively. For example,
    ''' an open C:\A\Book.xlsx and a requested C:\B\Book.xlsx share Book.xlsx but differ in folder,
    ''' so it throws, while the identical path passes. The loop counts from 1 because Excel
    ''' collections are 1-based.
    ''' </summary>
    Private Sub VerifyDuplicateWorkbook(ByVal fileName As String)
        Dim fname As String
        Dim existingWorkbookFileName As String
        Using helper As New ExcelHelper
            For i As Integer = 1 To _excelWorkbooks.Count
                existingWorkbookFileName = _excelWorkbooks(i).FullName

                fname = System.IO.Path.GetFileName(existingWorkbookFileName)
                If fname = System.IO.Path.GetFileName(fileName) Then
                    If System.IO.Path.GetDirectoryName(existingWorkbookFileName) <> System.IO.Path.GetDirectoryName(fileName) Then
                        Throw New WorkbookAlreadyOpenedFromDifferentLocationException(String.Format("Workbook {0} is already loaded from a different location.", fname), fileName, existingWorkbookFileName)
                    End If
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Removes the wrapper whose Closed event fired, looking it up by its current FileName. A
    ''' missing key is ignored, which covers the case where WorkbookBeforeClose already removed it.
    ''' </summary>
    Private Sub WorkbookClosedHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim wb As Workbook = sender
        If _workbooks.ContainsKey(wb.FileName) Then
            _workbooks.Remove(wb.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Excel raises this for every closing workbook, and ones without a wrapper are ignored. The
    ''' wrapper is disposed, then unregistered, and cancel is left alone so the close goes ahead.
    ''' </summary>
    Private Sub _excel_WorkbookBeforeClose(ByVal nativeWorkbook As Microsoft.Office.Interop.Excel.Workbook, ByRef cancel As Boolean)
        Dim closingFileName As String = nativeWorkbook.FullName
        If _workbooks.ContainsKey(closingFileName) Then
            _workbooks(closingFileName).Dispose()
            _workbooks.Remove(closingFileName)
        End If
    End Sub

    ''' <summary>
    ''' A plain Save leaves cancel False and Excel saves normally. For Save As, events are switched
    ''' off so the dialog's own save does not re-enter this handler. Excel's save is then cancelled
    ''' whether the user saved or dismissed the dialog. After a successful save, the wrapper is
    ''' given its new name and re-keyed from the old FullName to the new one. Finally restores
    ''' EnableEvents even if the dialog throws.
    ''' </summary>
    Private Sub _excel_WorkbookBeforeSave(ByVal nativeWorkbook As Microsoft.Office.Interop.Excel.Workbook, ByVal saveAsUI As Boolean, ByRef cancel As Boolean)
        Trace.WriteLine("Workbook saving")

        cancel = False
        Using helper As New ExcelHelper
            _excel.EnableEvents = False
            Try
                If saveAsUI Then
                    Dim fileName As String = nativeWorkbook.FullName
                    If _excel.Dialogs(Microsoft.Office.Interop.Excel.XlBuiltInDialog.xlDialogSaveAs).Show = True Then
                        Dim newFileName As String = nativeWorkbook.FullName
                        ' The dialog has already saved the workbook, so Excel's own save is cancelled.
                        cancel = True
                        If _workbooks.ContainsKey(fileName) Then
                            Dim wb As Workbook = _workbooks(fileName)
                            wb.SetFileName(newFileName)
                            _workbooks.Remove(fileName)
                            _workbooks.Add(newFileName, wb)
                        End If
                    Else
                        cancel = True
                    End If
                End If
            Finally
                _excel.EnableEvents = True
            End Try
        End Using
    End Sub
#End Region

#Region "Dispose code"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Runs its body only once, and _instances is decremented only on that first call. Unlike
        ' ShutDown, it releases references without calling Quit, so Excel keeps running. Any
        ' COMException during cleanup is swallowed so that the flag below is still set.
        If Not disposedValue Then
            _instances = _instances - 1
            Try
                ' Iterating a ToArray copy keeps the loop valid even if disposing a wrapper
                ' changes the dictionary.
                For Each wb As Workbook In _workbooks.Values.ToArray()
                    wb.Dispose()
                Next
                _workbooks.Clear()
                If (Not _excel Is Nothing) Then
                    Using helper As New ExcelHelper
                        Marshal.ReleaseComObject(_excelWorkbooks)
                        _excelWorkbooks = Nothing
                        Dim excelApp As Excel.Application
                        Try
                            RemoveHandlers()
                        Catch ex As COMException
                            Select Case ex.ErrorCode
                                Case -2147023174 ' RPC_S_SERVER_UNAVAILABLE 
                                    _excel = Nothing
                                Case Else
                                    Throw
                            End Select
                        End Try
                        excelApp = _excel
                        _excel = Nothing
                        If Not excelApp Is Nothing Then
                            Marshal.ReleaseComObject(excelApp)
                        End If
                    End Using
                End If
            Catch ex As COMException

            End Try
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this object, since the cleanup has already
        ' been done.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
