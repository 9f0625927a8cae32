' Option Compare Text makes the Like tests below case-insensitive, so ".XLSX" is routed the same
' as ".xlsx". Each workbook method checks the path, then accepts only extensions matching ".xl*".
' It then resolves an IDataAdapter from the service container and forwards the call unchanged. If
' the extension does not match, or no adapter is registered, the method returns Nothing instead of
' throwing. The class holds no workbook state of its own; each call resolves the adapter again.
Option Compare Text
Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
<Obsolete()>
Public Class DataAdapter
    Implements IDataAdapter
    ''' <summary>
    ''' Source of the adapter that does the real work; Dispose does not touch it.
    ''' </summary>
    Private _serviceContainer As IServiceContainer
    Sub New(serviceContainer As IServiceContainer)
        _serviceContainer = serviceContainer
    End Sub

    ReadOnly Property ServiceContainer As IServiceContainer
        Get
            Return _serviceContainer
        End Get
    End Property
    ''' <summary>
    ''' Example: "C:\data\book.xlsm" exists and gives ".xlsm", which matches, so the call is
    ''' forwarded. "C:\data\list.csv" exists but does not match, so Nothing is returned without
    ''' consulting the container.
    ''' </summary>
    Function GetWorkbook(fileName As String) As IWorkbook Implements IDataAdapter.GetWorkbook
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("fileName is null or empty.")
        End If
        ' Existence is checked before the extension, so a missing ".csv" file throws
        ' FileNotFoundException rather than returning Nothing.
        If Not File.Exists(fileName) Then Throw New FileNotFoundException($"File not found: {fileName}", fileName)
        Dim mExtension = Path.GetExtension(fileName)
        Dim mPresenterID = String.Empty
        ' Excel 
        If mExtension Like ".xl*" Then
            mPresenterID = "Excel"
        End If
        If String.IsNullOrEmpty(mPresenterID) Then Return Nothing
        ' Resolved on every call, so a registration made after this object was built is still
        ' picked up.
        Dim mDataAdapter = ServiceContainer.GetService(Of IDataAdapter)()
        If mDataAdapter IsNot Nothing Then
            Return mDataAdapter.GetWorkbook(fileName)
        End If
        Return Nothing
    End Function
    Function CreateWorkbook() As IWorkbook Implements IDataAdapter.CreateWorkbook
        Throw New NotImplementedException
    End Function
    ''' <summary>
    ''' Same routing as GetWorkbook, except that the path names a template that must already exist
    ''' on disk.
    ''' </summary>
    Function CreateWorkbook(templateName As String) As IWorkbook Implements IDataAdapter.CreateWorkbook
        If String.IsNullOrEmpty(templateName) Then
            Throw New ArgumentException("templateName is null or empty.")
        End If
        If Not File.Exists(templateName) Then Throw New FileNotFoundException($"File not found: {templateName}", templateName)
        Dim mExtension = Path.GetExtension(templateName)
        Dim mPresenterID = String.Empty
        ' Excel 
        If mExtension Like ".xl*" Then
            mPresenterID = "Excel"
        End If
        If String.IsNullOrEmpty(mPresenterID) Then Return Nothing
        Dim mDataAdapter = ServiceContainer.GetService(Of IDataAdapter)()
        If mDataAdapter IsNot Nothing Then
            Return mDataAdapter.CreateWorkbook(templateName)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' openAsReadOnly is passed through untouched; the read-only choice is made by the resolved
    ''' adapter.
    ''' </summary>
    Function OpenWorkbook(fileName As String, openAsReadOnly As Boolean) As IWorkbook Implements IDataAdapter.OpenWorkbook
        If String.IsNullOrEmpty(fileName) Then
            Throw New ArgumentException("fileName is null or empty.")
        End If
        If Not File.Exists(fileName) Then Throw New FileNotFoundException($"File not found: {fileName}", fileName)
        Dim mExtension = Path.GetExtension(fileName)
        Dim mPresenterID = String.Empty
        ' Excel 
        If mExtension Like ".xl*" Then
            mPresenterID = "Excel"
        End If
        If String.IsNullOrEmpty(mPresenterID) Then Return Nothing
        Dim mDataAdapter = ServiceContainer.GetService(Of IDataAdapter)()
        If mDataAdapter IsNot Nothing Then
            Return mDataAdapter.OpenWorkbook(fileName, openAsReadOnly)
        End If
        Return Nothing
    End Function

    Property IsVisible As Boolean Implements IDataAdapter.IsVisible
        Get
            Throw New NotImplementedException
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException
        End Set
    End Property

    Sub ShutDown() Implements IDataAdapter.ShutDown
        Throw New NotImplementedException
    End Sub

    Sub StartUp(Optional stratProcess As Boolean = False, Optional retries As Integer = 10) Implements IDataAdapter.StartUp
        Throw New NotImplementedException
    End Sub

    ReadOnly Property ConnectionState As ConnectionState Implements IAdapter.ConnectionState
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
            End If
        End If
        ' The flag is set on every call, so repeated Dispose calls are harmless no-ops.
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(disposing:=True)
        GC.SuppressFinalize(Me)
    End Sub

    Function GetActiveWorkbook() As IWorkbook Implements IDataAdapter.GetActiveWorkbook
        Throw New NotImplementedException()
    End Function

    Public Event SelectionChanged As EventHandler(Of WorkbookSelectionChangedEventArgs) Implements IDataAdapter.SelectionChanged
    Sub EnumerateWorkbooks(callback As IDataAdapter.WorkbookDelegate) Implements IDataAdapter.EnumerateWorkbooks
        Throw New NotImplementedException()
    End Sub

    ReadOnly Property ProcessId As Integer Implements IAdapter.ProcessId
        Get
            Throw New NotImplementedException
        End Get
    End Property
End Class
