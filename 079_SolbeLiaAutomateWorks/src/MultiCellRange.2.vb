' Presents a rectangular block of cells whose Value is read and written as a whole through the
' native range, with two COM error codes turned into ConnectionLostException. It raises no Value
' notifications, neither on recalculation nor on value updates, and never reports containing a
' cell.
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel

Friend Class MultiCellRange
	Inherits RangePresenter
	Implements IMultiCellRange
	
#Region "Contructors"
	
	Friend Sub New (parent As Workbook, address as string, nativeRange as Range)
        MyBase.New(parent, address, nativeRange)
    End Sub

#End Region

#Region "Public"

    Public Overrides Sub ClearContents()
        ' After Dispose the native range is Nothing, so clearing then does nothing. Unlike the
        ' base version, which sets Value to Nothing, this calls the native ClearContents.
        If NativeRange Is Nothing Then
            Return
        End If

        NativeRange.ClearContents()
    End Sub

    Public Property Value As Object implements IMultiCellRange.Value
		Get
            Dim value_ As Object = Nothing
            Using helper As New ExcelHelper()
                Try
                    ' Reading a block of more than one cell yields Excel's two-dimensional value
                    ' array.
                    value_ = NativeRange.Value
                Catch ex As System.Runtime.InteropServices.COMException
                    Select Case (ex.ErrorCode)
                        ' Both error codes are reported as ConnectionLostException; other COM
                        ' errors are rethrown.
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
                Try
                    ' Unlike SingleCellRange, this write does not set _updatingValue.
                    NativeRange.Value = value
                Catch ex As System.Runtime.InteropServices.COMException
                    Select Case (ex.ErrorCode)
                        Case -2147023174, -2146827864
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case Else
                            Throw
                    End Select
                Finally
                End Try
            End Using
        End Set
    End Property
	
#End Region

#Region "Friend"

    Protected Overrides Sub NotifyCalculated()
        ' Multicell range should not update on calculate.
    End Sub

    Protected Overrides Sub NotifyValueUpdated()
        ' Multicell range should not update value.        
    End Sub

    Friend Overrides Function Contains(range As Range) As Boolean
        ' Always False, so this presenter never claims any cell.
        Return False
    End Function

#End Region

End Class
