' Presents an Excel range as a list of cell values. Normally each row becomes one item; with
' transpose each column does. When the other dimension is wider than one cell, each item is a
' List(Of Object) of that line's values, otherwise it is the single cell value. Empty cells become
' String.Empty. While reading, GetList records whether any cell holds a formula, and
' NotifyCalculated raises a Value change only in that case. Contains tests whether a single cell
' lies inside the range's row and column bounds.
Imports Microsoft.Office.Interop

Class ListRange
    Inherits RangePresenter

    Friend Sub New(parent As Workbook, address As String, nativeRange As Excel.Range, transpose As Boolean)
        MyBase.New(parent, address, nativeRange)

        _transpose = transpose
    End Sub

    Private _transpose As Boolean

    ''' <summary>
    ''' Every read of Value reads all the cells again; nothing is cached.
    ''' </summary>
    Public ReadOnly Property Value As IEnumerable(Of Object)
        Get
            Dim items As IEnumerable(Of Object) = Nothing
            Try
                items = GetList()
            Catch ex As System.Runtime.InteropServices.COMException
                Select Case ex.ErrorCode
                    ' Only this one COM code becomes ConnectionLostException; every other COM
                    ' error is rethrown unchanged.
                    Case &H800706BA
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
            Return items
        End Get
    End Property

    Public ReadOnly Property Transpose As Boolean
        Get
            Return _transpose
        End Get
    End Property

    Private _updatingValue As Boolean
    Private _shouldUpddateOnCalculate As Boolean
    Private _containedRanges As New List(Of String)

    Protected Overrides Sub NotifyValueUpdated()
        If Not _updatingValue Then
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Value"))
        End If
    End Sub

    Friend Function GetList() As IEnumerable(Of Object)

        ' Reset first, so the flag reflects only the most recent read.
        _shouldUpddateOnCalculate = False
        Dim _items As New List(Of Object)

        ' ExcelHelper switches the thread culture to en-US for the reads and puts the old culture
        ' back when the Using block ends, even on an exception.
        Using ExcelHlper As New ExcelHelper

            Dim _itmCnt As Integer
            If _transpose Then
                _itmCnt = NativeRange.Columns.Count
            Else
                _itmCnt = NativeRange.Rows.Count
            End If

            ' For a 3-row by 2-column range without transpose this gives 3 items of 2 values each;
            ' with transpose it gives 2 items of 3 values each.
            For l As Integer = 1 To _itmCnt
                Dim _itm As Object
                Dim sizeSecond As Integer
                If _transpose Then
                    sizeSecond = NativeRange.Rows.Count
                Else
                    sizeSecond = NativeRange.Columns.Count
                End If
                If sizeSecond > 1 Then
                    Dim _itm2 As New List(Of Object)
                    For a As Integer = 1 To sizeSecond
                        Dim _getRange As Excel.Range
                        If _transpose Then
                            ' Cells.Item takes (row, column), so transpose just swaps the index
                            ' order.
                            _getRange = CType(NativeRange.Cells.Item(a, l), Excel.Range)
                        Else
                            _getRange = CType(NativeRange.Cells.Item(l, a), Excel.Range)
                        End If

                        If _getRange.Value Is Nothing Then
                            _itm2.Add(String.Empty)
                        Else
                            _itm2.Add(_getRange.Value)
                        End If

                        ' Or accumulates the flag: a single formula cell anywhere keeps it True
                        ' for the whole read.
                        _shouldUpddateOnCalculate = _shouldUpddateOnCalculate Or CBool(_getRange.HasFormula)
                    Next
                    _itm = _itm2
                Else
                    Dim _getRange As Excel.Range
                    If _transpose Then
                        _getRange = CType(NativeRange.Cells.Item(1, l), Excel.Range)
                    Else
                        ' A single index walks the cells row by row, so for a one-column range
                        ' item l is row l.
                        _getRange = CType(NativeRange.Cells.Item(l), Excel.Range)
                    End If

                    If _getRange.Value Is Nothing Then
                        _itm = String.Empty
                    Else
                        _itm = _getRange.Value
                    End If

                    _shouldUpddateOnCalculate = _shouldUpddateOnCalculate Or CBool(_getRange.HasFormula)

                End If

                _items.Add(_itm)
            Next

        End Using

        Return _items
    End Function

    ''' <summary>
    ''' Only one cell on the same worksheet object (compared by reference) can match. It matches
    ''' when its row and column fall between the first and last row and column of NativeRange; for
    ''' B2:D5, C4 gives True and E4 gives False.
    ''' </summary>
    Friend Overrides Function Contains(range As Excel.Range) As Boolean
        If NativeRange Is Nothing Then Return False
        If range Is Nothing Then Return False
        If NativeRange.Worksheet IsNot range.Worksheet Then Return False
        If range.Cells.Count > 1 Then Return False

        Dim rowStart As Integer = CType(NativeRange.Rows(1), Excel.Range).Row
        Dim rowEnd As Integer = CType(NativeRange.Rows(NativeRange.Rows.Count), Excel.Range).Row

        Dim colStart As Integer = CType(NativeRange.Columns(1), Excel.Range).Column
        Dim colEnd As Integer = CType(NativeRange.Columns(NativeRange.Columns.Count), Excel.Range).Column

        Dim row = range.Row
        Dim col = range.Column
        If row >= rowStart And row <= rowEnd And col >= colStart And col <= colEnd Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Recalculation re-raises Value only when the last GetList saw a formula, since constant
    ''' values cannot change on recalculation.
    ''' </summary>
    Protected Overrides Sub NotifyCalculated()
        If _shouldUpddateOnCalculate Then
            NotifyValueUpdated()
        End If
    End Sub
End Class
