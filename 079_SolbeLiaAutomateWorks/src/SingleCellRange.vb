' Wraps a single Excel cell as an ISingleCellRange on top of RangePresenter, and reads its row and
' column numbers straight from the native interop range. Reads and writes of Value go through that
' native range. Two specific COM error codes become ConnectionLostException and all other COM
' errors are rethrown. The cell can return its whole row or column as a ListRange. Value updates
' and recalculations both raise a PropertyChanged event for Value.
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Friend Class SingleCellRange
    Inherits RangePresenter
    Implements ISingleCellRange

    Friend Sub New(parent As Workbook, address As String,
            nativeRange As Global.Microsoft.Office.Interop.Excel.Range)
        MyBase.New(parent, address,
            nativeRange)
    End Sub

    Public ReadOnly Property RowNumber As Integer Implements ISingleCellRange.RowNumber
        Get
            Return NativeRange.Row
        End Get
    End Property

    Public ReadOnly Property ColumnNumber As Integer Implements ISingleCellRange.ColumnNumber
        Get
            Return NativeRange.Column
        End Get
    End Property

    ''' <summary>
    ''' For cell C5, ColumnNumber is 3, so Columns.Item(3) is column C and Address() gives "$C:$C".
    ''' The True flag is the only argument that differs from GetRow's call.
    ''' </summary>
    Public Function GetColumn() As IListRange Implements ISingleCellRange.GetColumn
        Dim column2 = CType(NativeRange.Worksheet.Columns.Item(ColumnNumber),
            Global.Microsoft.Office.Interop.Excel.Range)
        Return New ListRange(Me.Parent, column2.Address(), column2, True)
    End Function

#Region "Get row"
    ''' <summary>
    ''' For cell C5, RowNumber is 5, so Rows.Item(5) is row 5 with address "$5:$5", passed with the
    ''' flag False.
    ''' </summary>
    Public Function GetRow() As IListRange Implements ISingleCellRange.GetRow
        Dim row2 = CType(NativeRange.Worksheet.Rows.Item(RowNumber),
            Global.Microsoft.Office.Interop.Excel.Range)
        Return New ListRange(Me.Parent, row2.Address(), row2, False)
    End Function
#End Region

    Public Property Value As Object Implements ISingleCellRange.Value
        Get
            Dim returnValue As Object = Nothing
            Using New ExcelHelper()
                Try
                    returnValue = NativeRange.Value
                Catch ex As COMException
                    ' Only these two codes become ConnectionLostException, which keeps the
                    ' original exception as its inner exception. Every other COM error is rethrown
                    ' unchanged.
                    Select Case ex.ErrorCode
                        Case -2147023174, -2146827864
                            Throw New ConnectionLostException(
                                "Connection to Excel is lost.",
                                ex)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
            Return returnValue
        End Get
        Set(ByVal value As Object)
            Using New ExcelHelper()
                ' _updatingValue is True only while the write runs. Finally clears it even when
                ' the assignment throws.
                _updatingValue = True
                Try
                    NativeRange.Value = value
                Catch ex As COMException
                    Select Case ex.ErrorCode
                        Case -2147023174, -2146827864
                            Throw New ConnectionLostException(
                                "Connection to Excel is lost.",
                                ex)
                        Case Else
                            Throw
                    End Select
                Finally
                    _updatingValue = False
                End Try
            End Using
        End Set
    End Property


    Protected Overrides Sub NotifyValueUpdated()
        ' After disposal no Value change event is raised.
        If Not IsDisposed Then
            Me.OnPropertyChanged(New PropertyChangedEventArgs("Value"))
        End If
    End Sub

    Friend Overrides Function Contains(range As Global.Microsoft.Office.Interop.Excel.Range) As Boolean
        If NativeRange Is Nothing Then Return False
        ' This is an exact match of local address strings, so a multi-cell range that includes
        ' this cell returns False.
        If NativeRange.AddressLocal =
            range.AddressLocal Then Return True
        Return False
    End Function

#Region "Calculate"
    Protected Overrides Sub NotifyCalculated()
        ' A recalculation is reported the same way as a value change.
        NotifyValueUpdated()
    End Sub
#End Region

End Class
