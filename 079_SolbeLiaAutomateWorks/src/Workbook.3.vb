Option Strict On

Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel

Partial Public Class Workbook
    Implements IWorkbook

    ''' <summary>
    ''' Runs lazily, so the helper stays alive until enumeration finishes or the enumerator is
    ''' disposed.
    ''' </summary>
    Private Iterator Function GetNamedRanges() As IEnumerable(Of NamedRange)
        Using helper As New ExcelHelper()
            For Each excelName As Name In _names
                Try
                    Dim range As Range = excelName.RefersToRange
                    Dim address As String = String.Format("{0}!{1}", DirectCast(range.Worksheet, _Worksheet).Name, range.Address(ReferenceStyle:=XlReferenceStyle.xlA1))
                    Yield New NamedRange(excelName.Name, Me.GetRange(address, False))
                Catch ex As COMException
                    ' Only this COM error code skips the name with a trace; any other COM
                    ' failure reaches the caller.
                    If ex.ErrorCode = -2146827284 Then
                        Trace.WriteLine($"Failed to get named range {excelName.Name}")
                    Else
                        Throw
                    End If
                End Try
            Next
        End Using
    End Function
End Class
