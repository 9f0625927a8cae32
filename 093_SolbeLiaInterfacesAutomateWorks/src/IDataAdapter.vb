''' <summary>
''' Contract for driving a spreadsheet application. It starts or connects, toggles visibility and
''' calculation, loads add-ins and runs macros. It gets, opens, creates or enumerates workbooks.
''' StartUp defaults to startProcess False and 10 retries.
''' </summary>
Public Interface IDataAdapter
    Inherits IDisposable, IAdapter

    Sub StartUp(Optional startProcess As Boolean = False, Optional retries As Integer = 10)

    Function TryConnect() As Boolean
    Sub Connect()
    Sub ShutDown()
    Property IsVisible As Boolean
    Property EnableCalculation As Boolean
    Sub LoadAddIn(path As Object)
    Sub RunMacro(methodName As String)
    Sub RunMacro(methodName As String, argument As Object)

    Function GetWorkbook(fileName As String) As IWorkbook
    Function GetActiveWorkbook() As IWorkbook
    Function OpenWorkbook(fileName As String, openAsReadOnly As Boolean) As IWorkbook
    Function CreateWorkbook() As IWorkbook
    Function CreateWorkbook(templateName As String) As IWorkbook

    Event SelectionChanged As EventHandler(Of WorkbookSelectionChangedEventArgs)
    ''' <summary>
    ''' EnumerateWorkbooks passes each workbook's file name and whether it is the active one to this
    ''' callback.
    ''' </summary>
    Delegate Sub WorkbookDelegate(fileName As String, isActive As Boolean)
    Sub EnumerateWorkbooks(callback As WorkbookDelegate)
End Interface
