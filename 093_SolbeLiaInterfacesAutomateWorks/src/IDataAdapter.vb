''' <summary>
''' The adapter is IDisposable, so its owner must dispose it to release the connection.
''' </summary>
Public Interface IDataAdapter
    Inherits IDisposable

    ReadOnly Property ProcessId As Integer

    ''' <summary>
    ''' By default it attaches without starting a process, with retries set to 10. Optional
    ''' defaults are compiled into callers, so changing them only affects callers that are
    ''' recompiled.
    ''' </summary>
    Sub StartUp(Optional startProcess As Boolean = False, Optional retries As Integer = 10)

    ReadOnly Property ConnectionState As ConnectionState
    Sub ShutDown()
    Property IsVisible As Boolean

    Function GetWorkbook(fileName As String) As IWorkbook
    Function GetActiveWorkbook() As IWorkbook
    Function OpenWorkbook(fileName As String, openAsReadOnly As Boolean) As IWorkbook
    Function CreateWorkbook() As IWorkbook
    Function CreateWorkbook(templateName As String) As IWorkbook

    Event SelectionChanged As EventHandler(Of WorkbookSelectionChangedEventArgs)
    ''' <summary>
    ''' The callback is called once per open workbook, with isActive marking the active one.
    ''' </summary>
    Delegate Sub WorkbookDelegate(fileName As String, isActive As Boolean)
    Sub EnumerateWorkbooks(callback As WorkbookDelegate)
End Interface
