' Presents one Excel cell: its row and column numbers, its Value read and written directly on the
' native cell, and ListRange views of the whole worksheet row or column that contains it. Every
' recalculation raises PropertyChanged for Value unless the presenter is disposed. Contains
' matches a cell by comparing local address text.
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel

Friend Class SingleCellRange
	Inherits RangePresenter
	Implements ISingleCellRange
	
#Region "Contructors"
	
	Friend Sub New (parent As Workbook, address as string, nativeRange as Microsoft.Office.Interop.Excel.Range)
        MyBase.New(parent, address, nativeRange)
    End Sub

#End Region

#Region "Public"
	
	''' <summary>Gets the row number of current cell</summary>
	Public ReadOnly Property RowNumber As Integer implements ISingleCellRange.RowNumber
		Get			
			Return NativeRange.Row
		End Get
	End Property
	
	''' <summary>Gets the column number of current cell</summary>
	Public ReadOnly Property ColumnNumber As Integer Implements ISingleCellRange.ColumnNumber
		Get
			Return NativeRange.Column
		End Get
	End Property
	
	''' <summary>Gets column related to current cell</summary>	
	Public Function GetColumn() As IListRange Implements ISingleCellRange.GetColumn
		' The whole worksheet column is wrapped with transpose set. GetList then walks its one
		' column and yields a single entry: an array of every cell in that column.
		Dim column as Range = CType(NativeRange.Worksheet.Columns(ColumnNumber), Microsoft.Office.Interop.Excel.Range)
		Return New ListRange(Parent, column.Address(), column, True)		
	End Function
	
	''' <summary>Gets row related to current cell</summary>	
	Public Function GetRow() As IListRange Implements ISingleCellRange.GetRow
		Dim row as Range = CType(NativeRange.Worksheet.Rows(RowNumber), Microsoft.Office.Interop.Excel.Range)
		' Not transposed, a whole row gives one iteration over its one row, so the list holds a
		' single array of every cell in the row.
		Return New ListRange(Parent, row.Address(), row, False)
	End Function
	
	Public Property Value As Object Implements ISingleCellRange.Value
		Get
            Dim value_ As Object = Nothing
            Using helper As New ExcelHelper()
                Try
                    value_ = NativeRange.Value
                Catch ex As System.Runtime.InteropServices.COMException
                    Select Case (ex.ErrorCode)
                        ' Both error codes become ConnectionLostException; any other COM error is
                        ' rethrown.
                        Case -2147023174, -2146827864
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
            Return value_
		End Get
		Set(value As object)
            Using helper As New ExcelHelper()
                ' _updatingValue is set for the duration of the write and cleared in Finally, so a
                ' failed write does not leave it set.
                _updatingValue = True
                Try
                    NativeRange.Value = value
                Catch ex As System.Runtime.InteropServices.COMException
                    Select Case (ex.ErrorCode)
                        Case -2147023174, -2146827864
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                Finally
                    _updatingValue = False
                End Try
            End Using
        End Set
    End Property
	
#End Region

#Region "Friend"

    Protected Overrides Sub NotifyValueUpdated()
        ' A disposed presenter raises no event.
        If (IsDisposed) Then
            Return
        End If
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
    End Sub

    Friend Overrides Function Contains(range As Range) As Boolean
        If NativeRange Is Nothing Then
            Return False
        End If
        ' Only the local address text is compared; for example, $B$2 matches $B$2.
        Return (NativeRange.AddressLocal() = range.AddressLocal())
    End Function

    Protected Overrides Sub NotifyCalculated()
        ' Unlike ListRange, a single cell raises a notification on every recalculation, whether or
        ' not it holds a formula.
        NotifyValueUpdated()
    End Sub
#End Region

End Class
