' Wraps a rectangular Excel block whose contents are read and written as one value through the
' native Range.Value. On both get and set, the two listed COM error codes become
' ConnectionLostException and other COM errors are rethrown. It takes no part in change tracking:
' both notification hooks are empty, and Contains always answers False.
Imports SolbeLia.Interfaces.AutomateWorks

Friend Class MultiCellRange
    Inherits RangePresenter

    Implements IMultiCellRange

    Friend Sub New(parent As Workbook, address As String, nativeRange As Microsoft.Office.Interop.Excel.Range)
        MyBase.New(parent, address, nativeRange)
    End Sub

#Region "Implements IMultiRange"

    ''' <summary>
    ''' Replaces the base behaviour of assigning Nothing to Value with the native ClearContents
    ''' call, and does nothing when no range is held.
    ''' </summary>
    Public Overrides Sub ClearContents()
        If Nothing IsNot NativeRange Then
            NativeRange.ClearContents()
        End If
    End Sub


    ''' <summary>
    ''' The value passes to and from Excel unchanged; get and set share the same error mapping.
    ''' </summary>
    Public Property Value As Object Implements IMultiCellRange.Value
        Get
            Using New ExcelHelper
                Try
                    Return Me.NativeRange.Value
                Catch com As System.Runtime.InteropServices.COMException
                    Select Case com.ErrorCode
                        Case -2147023174, &H800A01A8 'The RPC server is unavailable.
                            Throw New ConnectionLostException("Connection to Excel is lost.", com)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End Get
        Set(value As Object)
            Using New ExcelHelper
                Try
                    Me.NativeRange.Value = value
                Catch com As System.Runtime.InteropServices.COMException
                    Select Case com.ErrorCode
                        Case -2147023174, &H800A01A8 'The RPC server is unavailable.
                            Throw New ConnectionLostException("Connection to Excel is lost.", com)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End Set
    End Property

    Protected Overrides Sub NotifyCalculated()
        'Not relevant
    End Sub

    Protected Overrides Sub NotifyValueUpdated()
        'Not relevant
    End Sub

    Friend Overrides Function Contains(range As Microsoft.Office.Interop.Excel.Range) As Boolean
        Return False
    End Function


#End Region
End Class
