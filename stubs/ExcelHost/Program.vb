' Starts the runner: ExcelHost.exe [workbook] [button ...]. Opens the workbook file (or creates a new workbook that
' is saved there), clicks the named ribbon buttons in turn (a click that fails is reported and the next one
' follows, as Office does), saves the workbook and closes Excel.
Imports System.IO

Module Program

    Function Main(args As String()) As Integer
        Dim host = ExcelHost.Start()
        Dim workbookPath = args.FirstOrDefault()
        If workbookPath IsNot Nothing Then
            If File.Exists(workbookPath) Then
                host.Excel.Workbooks.Open(workbookPath)
            Else
                host.Excel.Workbooks.Add()
            End If
        End If
        For Each buttonName In args.Skip(1)
            Console.WriteLine("Click {0} ({1})", buttonName, host.Button(buttonName).Label)
            Try
                host.Click(buttonName)
            Catch ex As Exception
                Console.Error.WriteLine("{0} stopped: {1}", buttonName, ex.Message)
            End Try
        Next
        If workbookPath IsNot Nothing AndAlso host.Excel.ActiveWorkbook IsNot Nothing Then
            host.Excel.ActiveWorkbook.SaveAs(Path.GetFullPath(workbookPath))
            For Each sheet As Microsoft.Office.Interop.Excel.Worksheet In host.Excel.ActiveWorkbook.Worksheets
                Console.WriteLine("Sheet {0}", sheet.Name)
            Next
        End If
        host.Shutdown()
        Return 0
    End Function

End Module
