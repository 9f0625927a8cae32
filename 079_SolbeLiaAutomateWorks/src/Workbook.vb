' Wraps one Excel interop workbook behind IWorkbook: it caches the workbook's Worksheets and Names
' collections, and it hands out range presenters that it keeps in _ranges. Sheet change and
' calculate events are forwarded to those presenters, and selection changes are raised as
' SelectionChanged. Close and Dispose tear down in the same order: presenters first, then event
' handlers, then the cached COM collections, then the workbook itself. Whether the workbook is
' closed in Excel or only released depends on the flag given to the constructor.
Imports System.IO
Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Win32

Partial Public Class Workbook
    Implements IWorkbook

    Private ReadOnly _parent As ExcelAdapter
    ''' <summary>
    ''' When True, Close shuts the workbook in Excel without saving; when False, Close only releases
    ''' the COM reference and leaves the document open. WasOpened exposes this flag.
    ''' </summary>
    Private ReadOnly _closeDocumentOnDispose As Boolean
    Private WithEvents _workbook As Microsoft.Office.Interop.Excel.Workbook 'this is from Excel
    Private _worksheets As Sheets

    Private _names As Names
    ''' <summary>
    ''' Every presenter handed out by the GetRange overloads and GetMultiRange is registered here,
    ''' so it receives change and calculate notifications and is disposed together with the
    ''' workbook.
    ''' </summary>
    Private ReadOnly _ranges As New List(Of RangePresenter)

    Friend Sub New(parent As ExcelAdapter, workbook As Microsoft.Office.Interop.Excel.Workbook, closeDocumentOnDispose As Boolean)
        _workbook = workbook
        ' FullName is read once inside an ExcelHelper scope; FileName later returns this cached
        ' value unless SetFileName replaces it.
        Using New ExcelHelper
            _fileName = _workbook.FullName
        End Using
        ' The Worksheets and Names collections are held as separate COM references, and Close and
        ' Dispose release them explicitly.
        _worksheets = _workbook.Worksheets
        _names = _workbook.Names
        _closeDocumentOnDispose = closeDocumentOnDispose
        _parent = parent

        ' Handler wiring comes last, after every field it may touch has been assigned.
        AddHandlers()
    End Sub

    Public ReadOnly Property DataAdapter As IDataAdapter Implements IWorkbook.DataAdapter
        Get
            Return _parent
        End Get
    End Property

    Public ReadOnly Property WasOpened As Boolean Implements IWorkbook.WasOpened
        Get
            Return _closeDocumentOnDispose
        End Get
    End Property

    Friend ReadOnly Property ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return _workbook
        End Get
    End Property

    Public Property ScreenUpdating As Boolean Implements IWorkbook.ScreenUpdating
        Get
            Return _parent.ScreenUpdating
        End Get
        Set(value As Boolean)

            ' The setter also sets EnableCalculation on every worksheet to the same value, while
            ' the getter reads only the parent's flag.
            _parent.ScreenUpdating = value
            For Each item As Worksheet In _workbook.Worksheets
                item.EnableCalculation = value
            Next

        End Set
    End Property

    Public Sub EnableUpdates() Implements IWorkbook.EnableUpdates
    End Sub

    Public Sub DisableUpdates() Implements IWorkbook.DisableUpdates
    End Sub

    Friend Event Closed As EventHandler

    Protected Overridable Sub OnClosed(e As EventArgs)
        RaiseEvent Closed(Me, e)
    End Sub

    Private _fileName As String

    Public Event FileNameChanged As EventHandler(Of EventArgs) Implements IWorkbook.FileNameChanged

    Protected Overridable Sub OnFileNameChanged(e As EventArgs)
        RaiseEvent FileNameChanged(Me, e)
    End Sub

    Private _localPath As String

    Public Sub Activate() Implements IWorkbook.Activate
        Using New ExcelHelper
            If _workbook IsNot Nothing Then
                _workbook.Activate()
            End If
        End Using
    End Sub

    Public Sub Close() Implements IWorkbook.Close
        ' After Dispose, Close does nothing.
        If disposedValue Then Return

        Try
            'Because _ranges is changing when disposing each range, work on a copy
            For Each item As RangePresenter In _ranges.ToArray()
                item.Dispose()
                _ranges.Remove(item)
            Next

            Using New ExcelHelper
                If _workbook IsNot Nothing Then

                    Try
                        RemoveHanlders()
                    Catch ex As COMException
                        Select Case ex.ErrorCode
                            ' Handler removal can fail when Excel is already gone. Those two codes
                            ' are tolerated so that the rest of the teardown still runs, and any
                            ' other COM error propagates.
                            Case -2147417848, -2147023174
                                'Ignore
                                'RPC_E_DISCONNECTED (-2147417848) or RPC server unavailable (-2147023174)
                            Case Else
                                Throw
                        End Select
                    End Try

                    ' The collection references are released before the workbook itself, which
                    ' mirrors the order in Dispose.
                    Marshal.ReleaseComObject(_worksheets)
                    Marshal.ReleaseComObject(_names)
                    _worksheets = Nothing
                    _names = Nothing

                    If _closeDocumentOnDispose Then
                        ' _workbook is cleared before the Close call, so a failure or early exit
                        ' still leaves no reference to the closed document.
                        Dim tmpWorkbook = _workbook
                        _workbook = Nothing
                        Try
                            ' Passing False closes the workbook without saving pending changes.
                            tmpWorkbook.Close(False)
                        Catch ex As COMException
                            Select Case ex.ErrorCode
                                Case -2147417848, -2147023174
                                    'Ignore
                                    'RPC_E_DISCONNECTED (-2147417848) or RPC server unavailable (-2147023174)
                                    Exit Sub
                                Case Else
                                    Throw
                            End Select
                        End Try

                    Else
                        Dim tmpWorkbook = _workbook
                        _workbook = Nothing
                        ' The workbook stays open in Excel; only this process's COM reference is
                        ' dropped.
                        Marshal.ReleaseComObject(tmpWorkbook)
                    End If
                End If
            End Using
        Finally
            ' Closed is raised on every path out of the Try, whether it ends normally, through
            ' Exit Sub, or through a rethrown exception.
            OnClosed(EventArgs.Empty)
        End Try
    End Sub

    Public ReadOnly Property FileName As String Implements IWorkbook.FileName
        Get
            Return _fileName
        End Get
    End Property

    Friend Sub SetFileName(value As String)
        _fileName = value
    End Sub

    Public ReadOnly Property LocalPath As String Implements IWorkbook.LocalPath
        Get
            If _localPath Is Nothing Then
                ' The value is computed on the first read and then cached for later reads.
                _localPath = GetLocalPath(_fileName)
            End If
            Return _localPath
        End Get
    End Property

    Private Function GetLocalPath(uriPath As String) As String
        Dim retVal As String = uriPath
        If String.IsNullOrEmpty(retVal) Then Return String.Empty
        ' Only URL-style names are rewritten; local paths are returned unchanged, and an empty or
        ' Nothing name gives an empty string.
        If retVal.ToLower().StartsWith("http") Then
            Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Environment")
                ' The root folder comes from the per-user Environment registry key, and the
                ' OneDriveCommercial value is tried only when the OneDrive value is empty.
                Dim OneDriveRoot = regKey.GetValue("OneDrive", String.Empty).ToString()
                If String.IsNullOrEmpty(OneDriveRoot) Then
                    OneDriveRoot = regKey.GetValue("OneDriveCommercial", String.Empty).ToString()
                End If
                If Not String.IsNullOrEmpty(OneDriveRoot) Then
                    ' When the root does not contain "Documents", IndexOf returns -1, so the
                    ' Substring starts at 0 and the whole root is kept.
                    OneDriveRoot = OneDriveRoot.Substring(OneDriveRoot.IndexOf("Documents") + 1)
                End If
                Dim myUri As Uri = New Uri(retVal)
                retVal = myUri.LocalPath
                ' Example: a LocalPath of "/personal/u/Documents/Sub/Book.xlsx" becomes
                ' "Documents/Sub/Book.xlsx" and then "Sub/Book.xlsx". It is then turned into
                ' "Sub\Book.xlsx" and combined with the root.
                retVal = retVal.Substring(retVal.IndexOf("Documents"))
                retVal = retVal.Substring(retVal.IndexOf("/") + 1)
                retVal = retVal.Replace("/"c, "\"c)
                retVal = Path.Combine(OneDriveRoot, retVal)
            End Using
        End If
        Return retVal
    End Function

    Public Function GetSelectionInfo() As WorkbookSelectionInfo Implements IWorkbook.GetSelectionInfo

        Dim application As Microsoft.Office.Interop.Excel.Application = Nothing
        Dim range As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook = Nothing

        Try
            application = _workbook.Application
            range = application.Selection
            ' With no selection the function returns Nothing, and the Finally block still releases
            ' the application reference.
            If range Is Nothing Then Return Nothing

            Dim retVal As New WorkbookSelectionInfo
            worksheet = range.Worksheet
            workbook = worksheet.Parent
            ' A selection that lies in a workbook from a different folder Path gives Nothing
            ' instead of describing another workbook's cells.
            If Not workbook.Path = _workbook.Path Then
                Return Nothing
            End If
            retVal.WorksheetName = worksheet.Name
            retVal.Address = range.Address
            retVal.Row = range.Row
            retVal.Column = range.Column
            retVal.Rows = range.RowsCount()
            retVal.Columns = range.ColumnsCount()

            Return retVal

        Finally
            ' Every COM object obtained in the Try is released on all exit paths. The checks for
            ' Nothing cover early returns that happen before a variable was assigned.
            If workbook IsNot Nothing Then Marshal.ReleaseComObject(workbook)
            If worksheet IsNot Nothing Then Marshal.ReleaseComObject(worksheet)
            If range IsNot Nothing Then Marshal.ReleaseComObject(range)
            Marshal.ReleaseComObject(application)
        End Try
    End Function

    Public Function GetMultiRange(worksheetName As String, startRowIndex As Integer, startColumnIndex As Integer, rowCount As Integer, columnCount As Integer) As IMultiCellRange Implements IWorkbook.GetMultiRange

        ' After disposal no new presenters are created or registered.
        If disposedValue Then Return Nothing
        Dim retVal As MultiCellRange = RangePresenter.CreateMultiRange(Me, worksheetName, startRowIndex, startColumnIndex, rowCount, columnCount)

        If retVal IsNot Nothing Then
            ' A presenter that is already registered is not added twice, so it receives each
            ' notification only once.
            If Not _ranges.Contains(retVal) Then
                _ranges.Add(retVal)
            End If
        End If
        Return retVal
    End Function

    Public Function GetRange(address As String, transpose As Boolean) As IRange Implements IWorkbook.GetRange
        If disposedValue Then Return Nothing
        If String.IsNullOrEmpty(address) Then
            Return Nothing
        End If

        Dim retVal = RangePresenter.Create(Me, address, transpose)
        If retVal IsNot Nothing Then
            If Not _ranges.Contains(retVal) Then
                _ranges.Add(retVal)
            End If
        End If

        Return retVal
    End Function

    Public Sub WriteRows(worksheetName As String, startRow As Integer, startColumn As Integer, rows As List(Of Object())) Implements IWorkbook.WriteRows
        ' The column count comes from the first row. Shorter rows are padded with Nothing, and
        ' cells beyond that count in longer rows are not written.
        Dim cntOfRows = rows.Count
        If cntOfRows = 0 Then Return
        Dim cntOfColumns = rows(0).Count
        If cntOfColumns = 0 Then Return
        Dim worksheet As Worksheet = _workbook.Worksheets(worksheetName)
        ' Example: rows {a,b,c} and {d} give a 2x3 array whose second row is d, Nothing, Nothing.
        ' It is written from (startRow, startColumn) to (startRow+1, startColumn+2).
        Dim values(cntOfRows - 1, cntOfColumns - 1) As Object
        For i = 0 To cntOfRows - 1
            For j = 0 To cntOfColumns - 1
                values(i, j) = If(j < rows(i).Length, rows(i)(j), Nothing)
            Next
        Next

        Dim target = worksheet.Range(worksheet.Cells(startRow, startColumn), worksheet.Cells(startRow + cntOfRows - 1, startColumn + cntOfColumns - 1))
        ' The whole block is assigned in one call instead of cell by cell.
        target.Value = values

        Marshal.ReleaseComObject(target)
        Marshal.ReleaseComObject(worksheet)
    End Sub

    Public Function GetRange(worksheetName As String, row As Integer, column As Integer) As ISingleCellRange Implements IWorkbook.GetRange

        If disposedValue Then Return Nothing
        ' Unlike the address overload, this overload is guarded by the worksheet name; row and
        ' column are passed through unchecked.
        If String.IsNullOrEmpty(worksheetName) Then
            Return Nothing
        End If

        Dim retVal = RangePresenter.Create(Me, worksheetName, row, column)
        If retVal IsNot Nothing Then
            If Not _ranges.Contains(retVal) Then
                _ranges.Add(retVal)
            End If
        End If

        Return retVal
    End Function

    Public Sub Save() Implements IWorkbook.Save
        Using New ExcelHelper
            Try
                _workbook.Save()
            Catch ex As COMException
                Select Case ex.ErrorCode
                    ' Only the "RPC server unavailable" code becomes a ConnectionLostException;
                    ' every other COM error, including a disconnection, is rethrown as it is.
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
    End Sub

    Public Sub SaveAs(fileName As String) Implements IWorkbook.SaveAs
        Using New ExcelHelper
            Try
                _workbook.SaveAs(fileName)
            Catch ex As COMException
                Select Case ex.ErrorCode
                    ' The error mapping is the same as in Save.
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
    End Sub

    Private Sub _workbook_SheetCalculate(Sh As Object)
        If disposedValue Then Return
        ' Every registered presenter is told about every sheet calculation, whichever sheet it
        ' belongs to, and the snapshot lets a presenter leave _ranges during the loop without
        ' breaking it.
        For Each presenter As IRange In _ranges.ToArray()
            presenter.NotifyCalculated()
        Next
    End Sub

    Private Sub _workbook_SheetChange(sheet As Object, target As Range)
        If disposedValue Then Return

        For Each presenter As RangePresenter In _ranges.ToArray()
            ' Presenters that were disposed but not yet removed are skipped.
            If presenter.IsDisposed Then
                Continue For
            End If

            'It might not have to be the same object reference
            If presenter.Contains(target) Then
                DirectCast(presenter, IRange).NotifyValueUpdated()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Set at the end of Dispose. Close never sets it, so Dispose can still run after Close; by
    ''' then the cleared fields make it skip the COM releases.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then

            If _ranges IsNot Nothing Then
                ' The list is cleared before the presenters are disposed, so their NotifyDisposed
                ' calls find nothing to remove.
                Dim itemsToDispose() As RangePresenter = _ranges.ToArray()
                _ranges.Clear()

                For Each item As RangePresenter In itemsToDispose
                    If item IsNot Nothing AndAlso Not item.IsDisposed Then
                        item.Dispose()
                    End If
                Next
            End If

            Try
                ' Unlike Close, Dispose swallows every COMException here, so teardown continues
                ' whatever the cause.
                RemoveHanlders()

            Catch ex As COMException
            End Try


            ' Each field is set to Nothing before its object is released, so later calls see
            ' Nothing and not a released COM object.
            Dim sheets = _worksheets
            _worksheets = Nothing
            If sheets IsNot Nothing Then
                Marshal.ReleaseComObject(sheets)
            End If
            Dim names = _names
            _names = Nothing
            If names IsNot Nothing Then
                Marshal.ReleaseComObject(names)
            End If
            Dim workbook = _workbook
            _workbook = Nothing
            If workbook IsNot Nothing Then
                Marshal.ReleaseComObject(workbook)
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Event SelectionChanged As EventHandler(Of WorkbookSelectionChangedEventArgs) Implements IWorkbook.SelectionChanged

    Protected Sub OnSelectionChanged(e As WorkbookSelectionChangedEventArgs)
        RaiseEvent SelectionChanged(Me, e)
    End Sub


    Private Sub _workbook_SheetSelectionChange(Sh As Object, Target As Range)
        Trace.WriteLine("Worksheet selection changed", Me.GetType().Name)

        ' The event arguments carry the FullName of the workbook that owns the target, read
        ' through the worksheet's Parent.
        Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = Target.Worksheet
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook = worksheet.Parent
        Dim selectionInfo As New WorkbookSelectionInfo() With {
            .WorksheetName = worksheet.Name,
            .Column = Target.Column,
            .Row = Target.Row + 1,
            .Rows = Target.RowsCount,
            .Columns = Target.ColumnsCount,
            .Address = Target.Address
        }
        Dim e As New WorkbookSelectionChangedEventArgs(workbook.FullName, selectionInfo)
        OnSelectionChanged(e)

    End Sub

    Friend Sub NotifyFileNameChanged()
        OnFileNameChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Called by a presenter being disposed so that it leaves _ranges; a presenter that is not in
    ''' the list is ignored.
    ''' </summary>
    Friend Sub NotifyDisposed(rangePresenter As RangePresenter)
        If _ranges.Contains(rangePresenter) Then
            _ranges.Remove(rangePresenter)
        End If
    End Sub

    ''' <summary>
    ''' As an iterator it runs lazily, one name per step. Each range it yields is registered through
    ''' GetRange and is disposed with the workbook.
    ''' </summary>
    Public Iterator Function EnumerateNamedRanges() As IEnumerable(Of NamedRange)
        For Each item As Name In _names
            Using New ExcelHelper
                Try
                    Dim range = item.RefersToRange
                    ' The address takes the form SheetName!$A$1, so GetRange can resolve it
                    ' independently of the active sheet.
                    Dim address = $"{range.Worksheet.Name}!{range.Address}"
                    Yield New NamedRange(item.Name, GetRange(address, False))
                Catch ex As COMException
                    Select Case ex.ErrorCode
                        ' Names failing with this code are traced and skipped, and enumeration
                        ' goes on with the next name; any other COM error stops it.
                        Case -2146827284
                            Trace.WriteLine($"Failed to get named range {item.Name}")
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        Next
    End Function

End Class

#If False Then
''' <summary>
''' The #If False block keeps this class out of compilation. It pairs a workbook name with the range
''' it refers to.
''' </summary>
Public Class NamedRange
    Private ReadOnly _refersTo As IRange
    Private ReadOnly _name As String

    Friend Sub New(name As String, refersTo As IRange)
        _name = name
        _refersTo = refersTo
    End Sub

    Public ReadOnly Property RefersTo() As IRange
        Get
            Return _refersTo
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

End Class
#End If
