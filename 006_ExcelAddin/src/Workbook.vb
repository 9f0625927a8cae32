' Wraps one Excel interop Workbook together with its Sheets and Names. It hands out RangePresenter
' objects per address, caching one instance per address so repeated requests share it. The
' SheetCalculate and SheetChange handlers forward to those cached ranges as calculation and
' value-update notifications. Close and Dispose both dispose the cached ranges, call
' RemoveHanlders and release the COM references. Close additionally closes the document without
' saving when closeDocumentOnDispose was set, and raises Closed. Close does not set the disposed
' flag; Dispose checks each COM field for null, so it can run after Close.
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Workbook

    Private _parent As ExcelAdapter
    ''' <summary>
    ''' Decides whether Close shuts the document in Excel or only drops this object's COM reference
    ''' to it.
    ''' </summary>
    Private _closeDocumentOnDispose As Boolean
    Private WithEvents _workbook As Microsoft.Office.Interop.Excel.Workbook
    Private _worksheets As Microsoft.Office.Interop.Excel.Sheets
    Private _names As Microsoft.Office.Interop.Excel.Names
    ''' <summary>
    ''' Keyed by each presenter's Address. The workbook owns these presenters and disposes them on
    ''' Close and Dispose.
    ''' </summary>
    Private _ranges As New Dictionary(Of String, RangePresenter)

    Friend Event Closed As EventHandler

    Public ReadOnly Property CloseDocumentOnDispose As Boolean
        Get
            Return _closeDocumentOnDispose
        End Get
    End Property

    Friend ReadOnly Property InteropWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return _workbook
        End Get
    End Property

    ''' <summary>
    ''' Only FileName is read here; LocalPath is computed lazily on first access. AddHandlers is
    ''' called last, after every field it may need is set.
    ''' </summary>
    Friend Sub New(parent As ExcelAdapter, workbook As Microsoft.Office.Interop.Excel.Workbook, closeDocumentOnDispose As Boolean)
        _workbook = workbook
        Using New ExcelHelper()
            _fileName = workbook.FullName
        End Using
        _worksheets = workbook.Worksheets
        _names = workbook.Names
        _closeDocumentOnDispose = closeDocumentOnDispose
        _parent = parent
        AddHandlers()
    End Sub

    Protected Overridable Sub OnClosed(ByVal e As EventArgs)
        RaiseEvent Closed(Me, e)
    End Sub

    Public Sub Activate()
        Using New ExcelHelper()
            If _workbook IsNot Nothing Then
                _workbook.Activate()
            End If
        End Using
    End Sub

    Public Sub Close()
        Dim item As RangePresenter
        If disposedValue Then
            Return
        End If

        Try
            ' Iterates over a ToArray snapshot, because removing entries from the dictionary while
            ' enumerating it directly would throw.
            For Each item In _ranges.Values.ToArray
                item.Dispose()
                _ranges.Remove(item.Address)
            Next

            Using New ExcelHelper()
                If _workbook IsNot Nothing Then
                    Try
                        RemoveHanlders()
                    Catch ex As COMException
                        ' These two COM error codes are tolerated so teardown continues when Excel
                        ' is unreachable; the second is the one Save maps to a lost connection.
                        ' Any other error is rethrown.
                        If ex.ErrorCode <> &H80010108 AndAlso ex.ErrorCode <> &H800706BA Then
                            Throw
                        End If
                    End Try
                    Marshal.ReleaseComObject(_worksheets)
                    Marshal.ReleaseComObject(_names)
                    _worksheets = Nothing
                    _names = Nothing

                    If _closeDocumentOnDispose Then
                        ' _workbook is cleared before Close(False) so a later Dispose does not
                        ' release it again. False discards unsaved changes.
                        Dim closingWorkbook = _workbook
                        _workbook = Nothing
                        Try
                            closingWorkbook.Close(False)
                        Catch ex As COMException
                            If ex.ErrorCode <> &H80010108 AndAlso
                               ex.ErrorCode <> &H800706BA Then
                                Throw
                            End If
                        End Try
                    Else
                        ' The document stays open in Excel; only this wrapper's reference is
                        ' released.
                        Dim releasedWorkbook = _workbook
                        _workbook = Nothing
                        Marshal.ReleaseComObject(releasedWorkbook)
                    End If
                End If
            End Using
        Finally
            ' Closed is raised even if teardown throws, but not when the object was already
            ' disposed.
            OnClosed(EventArgs.Empty)
        End Try
    End Sub

    Private _fileName As String
    Public ReadOnly Property FileName() As String
        Get
            Return _fileName
        End Get
    End Property

    Friend Sub SetFileName(value As String)
        _fileName = value
        _localPath = GetLocalPath(_fileName)
    End Sub

    Private _localPath As String
    Public ReadOnly Property LocalPath() As String
        Get
            ' An empty cached value is recomputed on each read, so an empty FileName yields an
            ' empty LocalPath every time. SetFileName refreshes both values together.
            If String.IsNullOrEmpty(_localPath) Then
                _localPath = GetLocalPath(_fileName)
            End If
            Return _localPath
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing when disposed, when the address is empty or when RangePresenter.Create
    ''' fails. Otherwise a new presenter is created first. If its Address is already cached, the new
    ''' one is disposed and the cached one is returned, so a later request's transpose flag does not
    ''' change an existing instance.
    ''' </summary>
    Public Function GetRange(address As String, transpose As Boolean) As IRange
        If disposedValue Then
            Return Nothing
        End If
        If String.IsNullOrEmpty(address) Then
            Return Nothing
        End If
        Dim item As RangePresenter = RangePresenter.Create(Me, address, transpose)
        If item Is Nothing Then
            Return Nothing
        End If
        If _ranges.ContainsKey(item.Address) Then
            Dim other As RangePresenter = _ranges(item.Address)
            item.Dispose()
            item = other
        Else
            _ranges.Add(item.Address, item)
        End If
        Return item
    End Function


    Public Sub Save()
        Using New ExcelHelper()
            Try
                _workbook.Save()
            Catch ex As COMException
                ' This code is converted to ConnectionLostException; every other COM error
                ' propagates unchanged.
                If ex.ErrorCode = &H800706BA Then
                    Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                End If
                Throw
            End Try
        End Using
    End Sub

    Public Sub SaveAs(fileName As String)
        Using New ExcelHelper()
            Try
                _workbook.SaveAs(fileName)
            Catch ex As COMException
                If ex.ErrorCode = &H800706BA Then
                    Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                End If
                Throw
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Non-http paths are returned unchanged. For an http path, the OneDrive folder comes from the
    ''' user's Environment registry key, trying "OneDrive" first and then "OneDriveCommercial".
    ''' Example: a URL path ".../Documents/Reports/Q1.xlsx" is cut to "Documents/Reports/Q1.xlsx",
    ''' then to "Reports/Q1.xlsx", then becomes "Reports\Q1.xlsx" and is combined with the OneDrive
    ''' folder.
    ''' </summary>
    Private Function GetLocalPath(ByVal uriPath As String) As String
        Dim resultPath = uriPath
        If String.IsNullOrEmpty(resultPath) Then
            Return String.Empty
        End If
        If resultPath.ToLower.StartsWith("http") Then
            Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Environment")
                Dim onedrive As String = regKey.GetValue("OneDrive", String.Empty).ToString()
                If String.IsNullOrEmpty(onedrive) Then
                    onedrive = regKey.GetValue("OneDriveCommercial", String.Empty).ToString()
                End If
                If Not String.IsNullOrEmpty(onedrive) Then
                    onedrive = onedrive.Substring(onedrive.IndexOf("Documents") + 1)
                End If
                Dim fileUri As New Uri(resultPath)
                resultPath = fileUri.LocalPath
                resultPath = resultPath.Substring(resultPath.IndexOf("Documents"))
                resultPath = resultPath.Substring(resultPath.IndexOf("/") + 1)
                resultPath = resultPath.Replace("/"c, "\"c)
                resultPath = Path.Combine(onedrive, resultPath)
            End Using
        End If
        Return resultPath
    End Function

    ''' <summary>
    ''' Every cached range is notified, whichever sheet was calculated.
    ''' </summary>
    Private Sub _workbook_SheetCalculate(Sh As Object)
        If disposedValue Then Return
        Dim item As IRange
        For Each item In _ranges.Values
            item.NotifyCalculated()
        Next
    End Sub

    Private Sub _workbook_SheetChange(sheet As Object, target As Microsoft.Office.Interop.Excel.Range)
        If disposedValue Then Return
        Dim address As String = $"{CType(sheet, Microsoft.Office.Interop.Excel.Worksheet).Name}!" & target.Address()

        ' Only ranges whose Contains reports the changed target are notified. The snapshot keeps
        ' enumeration valid if a notification adds or removes ranges.
        For Each item As RangePresenter In _ranges.Values.ToArray()
            If item.Contains(target) Then
                DirectCast(item, IRange).NotifyValueUpdated()
            End If
        Next
    End Sub

    Private disposedValue As Boolean

    ''' <summary>
    ''' Unlike Close, never closes the document and does not raise Closed, and any COMException from
    ''' RemoveHanlders is ignored. Each COM field is null-checked, so this can follow Close.
    ''' disposedValue is set last; after that, GetRange, Close and both event handlers return
    ''' immediately.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposedValue Then
            Return
        End If
        Dim item As RangePresenter
        For Each item In _ranges.Values.ToArray()
            item.Dispose()
            _ranges.Remove(item.Address)
        Next
        Try
            RemoveHanlders()
        Catch ex As COMException

        End Try
        If _worksheets IsNot Nothing Then
            Marshal.ReleaseComObject(_worksheets)
            _worksheets = Nothing
        End If
        If _names IsNot Nothing Then
            Marshal.ReleaseComObject(_names)
            _names = Nothing
        End If
        If _workbook IsNot Nothing Then
            Dim releasedWorkbook = _workbook
            _workbook = Nothing
            Marshal.ReleaseComObject(releasedWorkbook)
        End If
        disposedValue = True
    End Sub

    Protected ReadOnly Property Parent As ExcelAdapter
        Get
            Return _parent
        End Get
    End Property

    Public Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
