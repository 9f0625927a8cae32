' Presents one Excel cell. It exposes the cell's row and column numbers and whole-row or
' whole-column ListRange views, and it passes Value reads and writes straight to the COM range,
' turning connection-loss errors into ConnectionLostException. Every NotifyCalculated call raises
' a Value property change, while ListRange does so only after seeing a formula.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports SolbeLia.Interfaces.AutomateWorks

Friend Class SingleCellRange
    Inherits RangePresenter
    Implements ISingleCellRange

#Region "Contruction / Destruction"
    Friend Sub New(parent As Workbook, address As String, nativeRange As Range)
        MyBase.New(parent, address, nativeRange)
    End Sub
#End Region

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
    ''' Takes the worksheet's entire column at this cell's column number. With transpose True,
    ''' ListRange sees one line of many cells, so its Value holds a single array covering every cell
    ''' of the column, with empty cells read as empty strings.
    ''' </summary>
    Public Function GetColumn() As IListRange Implements ISingleCellRange.GetColumn
        Dim outerRange As Range = DirectCast(NativeRange.Worksheet.Columns.Item(ColumnNumber), Range)
        Return New ListRange(Parent, outerRange.Address, outerRange, True)
    End Function

    ''' <summary>
    ''' Takes the entire worksheet row without transpose. ListRange sees one row of many columns, so
    ''' its Value is likewise a single array.
    ''' </summary>
    Public Function GetRow() As IListRange Implements ISingleCellRange.GetRow
        Dim outerRange As Range = DirectCast(NativeRange.Worksheet.Rows.Item(RowNumber), Range)
        Return New ListRange(Parent, outerRange.Address, outerRange, False)
    End Function

    Public Shadows Property Value As Object Implements ISingleCellRange.Value
        Get
            Dim val As Object = Nothing

            Using helper = New ExcelHelper()
                Try
                    val = NativeRange.Value
                Catch e As COMException
                    'Connection to Excel is lost.
                    Select Case e.ErrorCode
                        Case -2147023174
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)
                        '(v6.1-19): The following does a job for excel 2003 not for 2013.
                        Case -2146827864
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using

            Return val

        End Get
        Set(value As Object)
            Using helper = New ExcelHelper()
                Try
                    ' The base-class flag marks a write in progress. Finally clears it even when
                    ' the COM call throws, so a failed write does not leave it set.
                    _updatingValue = True
                    NativeRange.Value = value
                Catch e As COMException
                    'Connection to Excel is lost.
                    Select Case e.ErrorCode
                        Case -2147023174
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)
                        '(v6.1-19): The following does a job for excel 2003 not for 2013.
                        Case -2146827864
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)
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
        ' Once the presenter is disposed, change events are no longer raised.
        If IsDisposed = False Then
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Value"))
        End If
    End Sub

    Friend Overrides Function Contains(range As Range) As Boolean
        If Me.NativeRange Is Nothing Then
            Return False
        ElseIf Me.NativeRange.AddressLocal = range.AddressLocal Then
            Return True
        Else
            Return False
        End If

    End Function

    Protected Overrides Sub NotifyCalculated()
        NotifyValueUpdated()
    End Sub

End Class
