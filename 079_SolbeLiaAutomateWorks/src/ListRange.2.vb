' Presents a multi-cell Excel range as a list. Reading Value walks the native range row by row, or
' column by column when transposed, and returns one entry per row or column. Each read through
' GetList also records whether any cell it read holds a formula. NotifyCalculated uses that record
' to decide whether a recalculation raises PropertyChanged for Value. Contains tests whether a
' single cell lies inside the range's bounding rows and columns on the same worksheet.
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel

Friend Class ListRange
    Inherits RangePresenter
    Implements IListRange

    ''' <summary>
    ''' The transpose flag is fixed at construction and decides whether GetList yields one entry per
    ''' column instead of one per row.
    ''' </summary>
    Friend Sub New(parent As Workbook, address As String, nativeRange As Range, transpose As Boolean)
        MyBase.New(parent, address, nativeRange)
        _transpose = transpose
    End Sub

    Public ReadOnly Property Value() As System.Collections.IEnumerable Implements IListRange.Value
        Get
            Dim value_ As System.Collections.IEnumerable = Nothing
            Try
                ' Only the error code below is turned into ConnectionLostException; every other
                ' COM error propagates unchanged through the Case Else rethrow.
                value_ = GetList()
            Catch ex As System.Runtime.InteropServices.COMException
                Select Case (ex.ErrorCode)
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case Else
                        Throw
                End Select
            End Try
            Return value_
        End Get
    End Property

    Public ReadOnly Property Transpose() As Boolean Implements IListRange.Transpose
        Get
            Return _transpose
        End Get
    End Property    

    Protected Overrides Sub NotifyValueUpdated()
        ' While _updatingValue is set, the notification is suppressed; otherwise PropertyChanged
        ' is raised for Value.
        If (_updatingValue) Then
            Return
        End If

        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
    End Sub

    Friend Function GetList() As System.Collections.IEnumerable
        ' The flag is reset before the walk so that it reflects only the cells of this read. Until
        ' GetList first runs it stays False, so recalculations raise nothing.
        _shouldUpddateOnCalculate = False
        Dim values As New List(Of Object)()
        Using helper As New ExcelHelper()
            Dim iterations As Integer
            If _transpose Then
                iterations = NativeRange.Columns.Count
            Else
                iterations = NativeRange.Rows.Count
            End If

            For iteration As Integer = 1 To iterations
                Dim backIterations As Integer

                If (_transpose) Then
                    backIterations = NativeRange.Rows.Count
                Else
                    backIterations = NativeRange.Columns.Count
                End If

                Dim value As Object
                ' Example: a 3x2 range that is not transposed gives three entries, each an array
                ' of two cell values. A 3x1 range gives three scalar values instead of one-element
                ' arrays. Transposed, a 2x3 range gives three arrays of two.
                If backIterations > 1 Then
                    Dim backCells As New System.Collections.Generic.List(Of Object)()
                    For backIndex As Integer = 1 To backIterations
                        Dim backCell As Range
                        If (_transpose) Then
                            backCell = NativeRange.Cells(backIndex, iteration)
                        Else
                            backCell = NativeRange.Cells(iteration, backIndex)
                        End If

                        ' Empty cells are reported as String.Empty rather than Nothing, here and
                        ' in the single-column branch.
                        If (backCell.Value Is Nothing) Then
                            backCells.Add(String.Empty)
                        Else
                            backCells.Add(backCell.Value)
                        End If
                        ' Or accumulates the result, so one formula cell anywhere in the range is
                        ' enough to make recalculation raise a notification.
                        _shouldUpddateOnCalculate = (_shouldUpddateOnCalculate Or CBool(backCell.HasFormula))
                    Next
                    value = backCells.ToArray()
                Else
                    Dim backCell As Range
                    If _transpose Then
                        backCell = NativeRange.Cells(1, iteration)
                    Else
                        ' With one column, the single-index Cells form counts down the range, so
                        ' iteration picks the iteration-th row.
                        backCell = NativeRange.Cells(iteration)
                    End If

                    If backCell.Value Is Nothing Then
                        value = String.Empty
                    Else
                        value = backCell.Value
                    End If
                    _shouldUpddateOnCalculate = (_shouldUpddateOnCalculate Or CBool(backCell.HasFormula))
                End If
                values.Add(value)
            Next
        End Using
        Return values.ToArray()
    End Function

    Friend Overrides Function Contains(range As Range) As Boolean
        If NativeRange Is Nothing Then
            Return False
        End If
        If range Is Nothing Then
            Return False
        End If
        If Not NativeRange.Worksheet Is range.Worksheet Then
            Return False
        End If
        ' Only single cells are tested; a multi-cell argument returns False even when it lies
        ' wholly inside.
        If range.Cells.Count > 1 Then
            Return False
        End If

        ' The bounds come from the first and last row and column of the range. Example: for B2:D5
        ' the bounds are rows 2 to 5 and columns 2 to 4, so C3 returns True and E3 returns False.
        Dim row As Integer = CType(NativeRange.Rows(1), Range).Row
        Dim toRow As Integer = CType(NativeRange.Rows(NativeRange.Rows.Count), Range).Row
        Dim column As Integer = CType(NativeRange.Columns(1), Range).Column
        Dim toColumn As Integer = CType(NativeRange.Columns(NativeRange.Columns.Count), Range).Column

        Dim testedRow As Integer = range.Row
        Dim testedColumn As Integer = range.Column
        Return (testedRow >= row And testedRow <= toRow And testedColumn >= column And testedColumn <= toColumn)
    End Function

    Protected Overrides Sub NotifyCalculated()
        ' A recalculation raises a Value notification only if the last GetList saw a formula cell.
        If _shouldUpddateOnCalculate Then
            NotifyValueUpdated()
        End If
    End Sub

#Region "Fields"
    Private _transpose As Boolean
    Private _shouldUpddateOnCalculate As Boolean
    Protected _containedRanges As List(Of String) = New List(Of String)()
#End Region

End Class
