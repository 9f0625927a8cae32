' Presents a multi-cell Excel range as a flat list of values and tracks when that list may change.
' GetList walks the range one row at a time, or one column at a time when transpose is set. Each
' step yields a scalar when the other dimension is one cell wide, and an array otherwise. While
' reading, GetList records whether any cell holds a formula, and NotifyCalculated raises a Value
' change only on that record, so Value must be read before a recalculation can notify.
Imports SolbeLia.Interfaces.AutomateWorks

Friend Class ListRange
    Inherits RangePresenter
    Implements IListRange

    Private _containedRanges As New List(Of String)
    ''' <summary>
    ''' Set by GetList when a cell it reads has a formula. NotifyCalculated
    ''' raises a Value change only while this is True.
    ''' </summary>
    Private _shouldUpddateOnCalculate As Boolean
    Private _transpose As Boolean

    Friend Sub New(parent As Workbook, address As String, nativeRange As Microsoft.Office.Interop.Excel.Range, transpose As Boolean)
        MyBase.New(parent, address, nativeRange)
        _transpose = transpose
    End Sub

    ''' <summary>
    ''' Reads through GetList. A COM failure with the RPC-unavailable code becomes
    ''' ConnectionLostException, and any other COM error is rethrown unchanged.
    ''' </summary>
    Public ReadOnly Property Value As System.Collections.IEnumerable Implements IListRange.Value
        Get
            Try
                Value = Me.GetList
            Catch com As System.Runtime.InteropServices.COMException
                Select Case com.ErrorCode
                    Case -2147023174 'The RPC server is unavailable.
                        Throw New ConnectionLostException("Connection to Excel is lost.", com)
                    Case Else
                        Throw
                End Select
            End Try
        End Get
    End Property

    Public ReadOnly Property Transpose As Boolean Implements IListRange.Transpose
        Get
            Return _transpose
        End Get
    End Property

    ''' <summary>
    ''' Raises PropertyChanged for Value, but not while the base class flag _updatingValue is True.
    ''' </summary>
    Protected Overrides Sub NotifyValueUpdated()
        If _updatingValue = False Then
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
        End If
    End Sub

    Friend Function GetList() As System.Collections.IEnumerable
        ' Cleared first so that the flag reflects only the cells of this read, not an earlier one.
        _shouldUpddateOnCalculate = False
        Dim lst As New List(Of Object)
        Using New ExcelHelper
            Dim numberOfColumns As Integer
            ' The outer count is rows normally and columns when transposed. Example: a 3-row by
            ' 2-column range gives three entries of two values each; the same range transposed
            ' gives two entries of three values.
            If _transpose = True Then
                numberOfColumns = NativeRange.Columns.Count
            Else
                numberOfColumns = NativeRange.Rows.Count
            End If

            For rowIndex As Integer = 1 To numberOfColumns
                Dim v As Object
                Dim numberOfRows As Integer

                If _transpose = True Then
                    numberOfRows = NativeRange.Rows.Count
                Else
                    numberOfRows = NativeRange.Columns.Count
                End If

                ' When the inner dimension is wider than one cell, its cells are collected into an
                ' array. A single-column range (or a single-row range when transposed) instead
                ' yields plain scalars, so A1:A3 gives three values.
                If numberOfRows > 1 Then
                    Dim innerList As New List(Of Object)
                    For columnIndex As Integer = 1 To numberOfRows
                        Dim c As Microsoft.Office.Interop.Excel.Range
                        If _transpose = True Then
                            c = NativeRange.Cells.Item(columnIndex, rowIndex)
                        Else
                            c = NativeRange.Cells.Item(rowIndex, columnIndex)
                        End If

                        ' Empty cells come back as Nothing and are stored as String.Empty, so the
                        ' list never holds Nothing.
                        If c.Value Is Nothing Then
                            innerList.Add(String.Empty)
                        Else
                            innerList.Add(c.Value)
                        End If
                        ' Or-accumulates across cells, so one formula anywhere in the range is
                        ' enough to keep recalculation notices on.
                        _shouldUpddateOnCalculate = _shouldUpddateOnCalculate Or CBool(c.HasFormula)
                    Next
                    v = innerList.ToArray
                Else
                    Dim c As Microsoft.Office.Interop.Excel.Range
                    If _transpose = True Then
                        c = NativeRange.Cells.Item(1, rowIndex)
                    Else
                        c = NativeRange.Cells.Item(rowIndex)
                    End If
                    If c.Value Is Nothing Then
                        v = String.Empty
                    Else
                        v = c.Value
                    End If
                    _shouldUpddateOnCalculate = _shouldUpddateOnCalculate Or CBool(c.HasFormula)
                End If
                lst.Add(v)
            Next
        End Using

        Return lst.ToArray
    End Function

    ''' <summary>
    ''' Returns True only for a single cell on the same Worksheet reference that lies within this
    ''' range's first-to-last row and column span. Example: for B2:D5, C3 is inside and E3 is not.
    ''' </summary>
    Friend Overrides Function Contains(range As Microsoft.Office.Interop.Excel.Range) As Boolean
        If Me.NativeRange Is Nothing Then Return False
        If range Is Nothing Then Return False
        If Me.NativeRange.Worksheet IsNot range.Worksheet Then Return False

        If range.Cells.Count > 1 Then Return False

        Dim rowFirst As Integer = DirectCast(Me.NativeRange.Rows(1), Microsoft.Office.Interop.Excel.Range).Row
        Dim rowLast As Integer = DirectCast(Me.NativeRange.Rows(Me.NativeRange.Rows.Count), Microsoft.Office.Interop.Excel.Range).Row
        Dim colFirst As Integer = DirectCast(Me.NativeRange.Columns(1), Microsoft.Office.Interop.Excel.Range).Column
        Dim colLast As Integer = DirectCast(Me.NativeRange.Columns(Me.NativeRange.Columns.Count), Microsoft.Office.Interop.Excel.Range).Column

        Dim rowIndex As Integer = range.Row
        Dim columnIndex As Integer = range.Column

        If rowIndex >= rowFirst = True And rowIndex <= rowLast = True And columnIndex >= colFirst = True And columnIndex <= colLast = True Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Forwards a recalculation as a Value change only when the last GetList saw a formula, so a
    ''' range holding only constants raises nothing.
    ''' </summary>
    Protected Overrides Sub NotifyCalculated()
        If _shouldUpddateOnCalculate Then
            Me.NotifyValueUpdated()
        End If
    End Sub
End Class
