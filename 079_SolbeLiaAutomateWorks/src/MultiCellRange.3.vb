' Presents a rectangular block of Excel cells whose Value is read and written in one call on the
' native range, with connection-loss COM errors turned into ConnectionLostException. Its
' calculation and value-update notifications are empty, so it raises no change events. Contains
' always reports False, so the block never claims a cell.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports SolbeLia.Interfaces.AutomateWorks

Friend Class MultiCellRange
    Inherits RangePresenter
    Implements IMultiCellRange

#Region "Contruction / Destruction"
    Friend Sub New(parent As Workbook, address As String, nativeRange As Range)
        MyBase.New(parent, address, nativeRange)
    End Sub
#End Region

    ''' <summary>
    ''' Clears cell contents through Excel's own ClearContents rather than writing Nothing as the
    ''' base class does. A presenter without a native range does nothing.
    ''' </summary>
    Public Overrides Sub ClearContents()
        If NativeRange Is Nothing Then
            Return
        End If
        NativeRange.ClearContents()
    End Sub

    Public Shadows Property Value As Object Implements IMultiCellRange.Value
        Get
            Dim val As Object = Nothing

            Using helper = New ExcelHelper()
                Try
                    ' For a multi-cell range Excel returns a one-based two-dimensional array
                    ' holding every cell's value, and the setter accepts the same shape.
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
                End Try
            End Using
        End Set
    End Property

    Protected Overrides Sub NotifyCalculated()
    End Sub

    Protected Overrides Sub NotifyValueUpdated()
    End Sub

    Friend Overrides Function Contains(range As Range) As Boolean
        Return False
    End Function


End Class
