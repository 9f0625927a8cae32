Imports System.Runtime.InteropServices

Imports Microsoft.Office.Interop.Excel

Imports SolbeLia.Interfaces.AutomateWorks

''' <summary>
''' IListRange implementation
''' </summary>
Friend Class ListRange
    Inherits RangePresenter
    Implements IListRange


#Region " Construction / Destruction "

    ''' <summary>
    ''' transpose picks what one list entry is: False makes each row of the native range an
    ''' entry, True makes each column an entry.
    ''' </summary>
    Friend Sub New(parent As Workbook, address As String, nativeRange As Range, transpose As Boolean)
        MyBase.New(parent, address, nativeRange)
        _transpose = transpose
    End Sub

#End Region

    ' Member variables 
    Private _transpose As Boolean
    Private _containedRanges As New List(Of String)
    ''' <summary>
    ''' Set only by GetList and read only by NotifyCalculated, so before the first read of Value
    ''' a recalculation raises nothing.
    ''' </summary>
    Private _shouldUpddateOnCalculate As Boolean

#Region " Implementation of Presentators "

    ''' <summary>
    ''' Nothing is cached, so every get reads every cell again through COM. Only the one error
    ''' code is turned into ConnectionLostException; other COM errors are rethrown unchanged.
    ''' </summary>
    Public Shadows ReadOnly Property Value As IEnumerable Implements IListRange.Value
        Get
            Dim listVal As IEnumerable = Nothing

            Try
                listVal = GetList()
            Catch e As COMException
                'Connection to Excel is lost.
                Select Case e.ErrorCode
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", e)
                    Case Else
                        Throw
                End Select
            End Try
            Return listVal
        End Get
    End Property

    Public ReadOnly Property Transpose As Boolean Implements IListRange.Transpose
        Get
            Return _transpose
        End Get
    End Property

    Protected Overrides Sub NotifyValueUpdated()
        '(v6.1-29): The following line to break a giant loop
        'caused by relation between a range and it's A1 formula.
        'If the following is not checked locally set to false,
        'a self updating process will call an stack overflow later.
        If Not _updatingValue Then
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
        End If
    End Sub

#End Region

#Region " Implementation "
    ''' <summary>
    ''' Returns one element per line. For example, a 3-row by 2-column range gives 3 elements of
    ''' Object(2) when not transposed, or 2 elements of Object(3) when transposed. A line one
    ''' cell wide gives the bare value instead of an array. Empty cells come back as
    ''' String.Empty, never Nothing.
    ''' </summary>
    Friend Function GetList() As IEnumerable
        Dim selectedRowIndex As Integer
        ' The flag is reset before the scan so it reflects only this read. If a COM call
        ' throws part way, it covers only the cells already scanned.
        _shouldUpddateOnCalculate = False

        Dim retVal As New List(Of Object)

        Dim count As Integer

        Using helper = New ExcelHelper()
            '(v6.1-29): Fixed starage range count issue.
            If _transpose Then
                count = NativeRange.Columns.Count
            Else
                count = NativeRange.Rows.Count
            End If

            Dim o As Object
            For selectedRowIndex = 1 To count

                Dim selectedColumnCount As Integer

                If _transpose Then
                    ' The line width is the same for every line; it is only re-read on each
                    ' pass.
                    selectedColumnCount = NativeRange.Rows.Count
                Else
                    selectedColumnCount = NativeRange.Columns.Count
                End If

                If selectedColumnCount > 1 Then
                    'Line contains multiple cells. Create an array.
                    Dim cellArray As New List(Of Object)
                    Dim selectedColumnIndex As Integer

                    For selectedColumnIndex = 1 To selectedColumnCount
                        Dim o1 As Range
                        '(v6.1-24): Fixed wrong populating of list ranges when in transpose mode.
                        If _transpose Then
                            ' Cells.Item takes (row, column), so in transpose mode the outer
                            ' index, which walks columns, goes second.
                            o1 = NativeRange.Cells.Item(selectedColumnIndex, selectedRowIndex)
                        Else
                            o1 = NativeRange.Cells.Item(selectedRowIndex, selectedColumnIndex)
                        End If

                        If o1.Value Is Nothing Then
                            '(v6.1-28): Fixed an issue when empty cells in a range causes adding Null objects to the result list.
                            cellArray.Add(String.Empty)
                        Else
                            cellArray.Add(o1.Value)
                        End If
                        _shouldUpddateOnCalculate = _shouldUpddateOnCalculate Or CBool(o1.HasFormula)
                    Next
                    o = cellArray.ToArray
                Else
                    'Line contains 1 cell. Direct value.
                    Dim o1 As Range
                    If _transpose Then
                        o1 = NativeRange.Cells.Item(1, selectedRowIndex)
                    Else
                        ' The single-index form counts across and then down; with one column
                        ' this is the n-th row.
                        o1 = NativeRange.Cells.Item(selectedRowIndex)
                    End If
                    '(v6.1-28): Fixed an issue when empty cells in a range causes adding Null objects to the result list.
                    If o1.Value Is Nothing Then
                        o = String.Empty
                    Else
                        o = o1.Value
                    End If
                    _shouldUpddateOnCalculate = _shouldUpddateOnCalculate Or CBool(o1.HasFormula)

                End If
                retVal.Add(o)

            Next
        End Using

        ' Callers get an Object array, with multi-cell lines nested as Object arrays.
        Return retVal.ToArray()
    End Function

    ''' <summary>
    ''' True only for a single cell on the same worksheet that falls inside the row and column
    ''' bounds. A multi-cell argument always gives False.
    ''' </summary>
    Friend Overrides Function Contains(range As Range) As Boolean
        If Me.NativeRange Is Nothing Then
            Return False
        ElseIf range Is Nothing Then
            Return False
        ElseIf Me.NativeRange.Worksheet IsNot range.Worksheet Then
            Return False
        ElseIf range.Cells.Count > 1 Then
            Return False
        Else
            'Firs one row one column range cell counting is on row. This fact IsNot different when transposed is True.
            Dim mainRowStartIndex As Integer = DirectCast(Me.NativeRange.Rows(1), Range).Row
            Dim mainRowEndIndex As Integer = DirectCast(Me.NativeRange.Rows(Me.NativeRange.Rows.Count), Range).Row
            Dim mainColumnStartIndex As Integer = DirectCast(Me.NativeRange.Columns(1), Range).Column
            Dim mainColumnEndIndex As Integer = DirectCast(Me.NativeRange.Columns(Me.NativeRange.Columns.Count), Range).Column

            Dim rowIndex As Integer = range.Row
            Dim columnIndex As Integer = range.Column

            ' A lengthy logic to find out if range is inside the parent range
            ' or just touches the border of parent rannge.
            If rowIndex >= mainRowStartIndex And rowIndex <= mainRowEndIndex And columnIndex >= mainColumnStartIndex And columnIndex <= mainColumnEndIndex Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Calculation notifier of range
    ''' </summary>
    ''' <remarks>
    ''' Whenever a workbook performs calculation each ranges will first notified by 
    ''' NotifyCalculation method if their worksheet flagged by the Application as
    ''' being calculated.
    ''' </remarks>
    Protected Overrides Sub NotifyCalculated()
        If _shouldUpddateOnCalculate Then
            NotifyValueUpdated()
        End If
    End Sub

#End Region

End Class
