Option Strict On

Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.AutomateWorks
Imports XL = Microsoft.Office.Interop.Excel

''' <summary>
''' Represents an Excel workbook
''' </summary>
Partial Public Class Workbook
    Implements IWorkbook

    ''' <summary>
    ''' Returns an enumerator that iterates through the NamedRanges
    ''' </summary>
    Public Iterator Function NamedRanges() As IEnumerable(Of NamedRange) Implements IWorkbook.NamedRanges
        ' The iterator body runs lazily, so helper is disposed only when enumeration finishes
        ' or the consumer stops early.
        Using helper As New ExcelHelper()
            For Each nm As XL.Name In _names
                Try
                    ' Reading RefersToRange throws a COMException when the name does not point
                    ' to cells.
                    With nm.RefersToRange
                        'The workbook created with PrintToDrawing adds a NamedRange "Print_Area" to _names.
                        'We only wish to return NamedRanges to the consumer when the RefersTo is a Range
                        Dim wksh As XL.Worksheet = DirectCast(.Worksheet, XL.Worksheet)
                        Dim reference As String = $"{wksh.Name}!{.Address(, , XL.XlReferenceStyle.xlA1)}"
                        Yield New NamedRange(nm.Name, GetRange(reference, False))
                    End With
                Catch exception As COMException
                    ' Only this error code is treated as a name without cells, which is logged
                    ' and skipped; any other COM error is rethrown and ends the enumeration.
                    If exception.ErrorCode = -2146827284 Then
                        Trace.WriteLine($"Failed to get named range {nm.Name}")
                    Else
                        Throw
                    End If
                End Try
            Next
        End Using
    End Function

End Class
