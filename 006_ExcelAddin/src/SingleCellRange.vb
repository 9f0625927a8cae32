' Presents a single Excel cell whose Value reads and writes the wrapped COM range. Both accessors
' translate the listed COM error codes into ConnectionLostException and rethrow any other COM
' error. Value-updated and calculated notifications both become a PropertyChanged event for
' "Value". That event goes through the base class, so it reaches handlers on the presenter's
' dispatcher thread.
Imports System.ComponentModel
Imports Microsoft.Office.Interop

Class SingleCellRange
    Inherits RangePresenter

    ''' <summary>
    ''' True only while the setter is writing to the cell.
    ''' </summary>
    Private _updatingValue As Boolean

    Friend Sub New(ByVal parent As Workbook, ByVal address As String, ByVal nativeRange As Excel.Range)
        MyBase.new(parent, address, nativeRange)
    End Sub

    Public Property Value As Object
        Get
            Dim v As Object = Nothing

            Using New ExcelHelper()
                Try
                    v = NativeRange.Value
                Catch ex As Runtime.InteropServices.COMException
                    ' Catch resource is offline and shutdown addin
                    Select Case ex.ErrorCode
                        ' Each of these two codes is treated as loss of the Excel connection.
                        Case -2147023174, -2146827864 ' resource is offline
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using

            Return v
        End Get
        Set(ByVal value As Object)
            Using New ExcelHelper()
                _updatingValue = True

                Try
                    NativeRange.Value = value
                Catch ex As Runtime.InteropServices.COMException
                    ' Catch resource is offline and shutdown addin
                    Select Case ex.ErrorCode
                        Case -2147023174, -2146827864 ' resource is offline
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                Finally
                    ' Reset in Finally, so the flag clears even when the write throws.
                    _updatingValue = False
                End Try
            End Using
        End Set
    End Property

    Protected Overrides Sub NotifyValueUpdated()
        OnPropertyChanged(New PropertyChangedEventArgs("Value"))
    End Sub

    ''' <summary>
    ''' Check if given cell is contained in the range.
    ''' </summary>
    ''' <param name="range"></param>
    ''' <returns></returns>
    ''' <remarks>Parameter range must contain only one cell.</remarks>
    Friend Overrides Function Contains(range As Excel.Range) As Boolean
        ' Compares the two cells' absolute A1 address strings, for example "$B$3" against "$B$3".
        Return NativeRange.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1) = range.Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
    End Function

    Protected Overrides Sub NotifyCalculated()
        ' A recalculation can change the cell's value, so it is reported the same way as an
        ' explicit update.
        NotifyValueUpdated()
    End Sub
End Class
