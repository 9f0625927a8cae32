Imports System.IO
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in loads once in a process, so all tests share one Excel that the runner started; each test works in a
''' workbook of its own.
''' </summary>
Friend Module AddInHost

    Private ReadOnly _host As New Lazy(Of ExcelHost.ExcelHost)(AddressOf ExcelHost.ExcelHost.Start)

    Public ReadOnly Property Host As ExcelHost.ExcelHost
        Get
            Return _host.Value
        End Get
    End Property

    ''' <summary>Lays an executable shell script, standing in for a program the ribbon starts.</summary>
    Public Sub LayScript(path As String, body As String)
        File.WriteAllText(path, "#!/bin/sh" & vbLf & body & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x """ & path & """") With {.UseShellExecute = False}).WaitForExit()
    End Sub

    Public Sub DeleteFiles(ParamArray paths As String())
        For Each p In paths
            If File.Exists(p) Then File.Delete(p)
        Next
    End Sub

    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim deadline = DateTime.UtcNow.AddSeconds(15)
        While Not condition()
            If DateTime.UtcNow > deadline Then Throw New TimeoutException()
            Thread.Sleep(50)
        End While
    End Sub

End Module
