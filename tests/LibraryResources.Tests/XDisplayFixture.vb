Imports System.Diagnostics
Imports System.IO
Imports System.Threading

''' <summary>
''' Mono's WinForms opens an X display when the first control is made. Where none is set, this
''' starts an Xvfb of its own for the tests that use it, and stops it afterwards.
''' </summary>
Public NotInheritable Class XDisplayFixture
    Implements IDisposable

    Private ReadOnly _xvfb As Process

    Public Sub New()
        If Type.GetType("Mono.Runtime") Is Nothing OrElse Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then
            Return
        End If
        Dim number As Integer = 100 + Process.GetCurrentProcess().Id Mod 800
        Dim info As New ProcessStartInfo("Xvfb", String.Format(":{0} -nolisten tcp", number)) With {
            .UseShellExecute = False, .RedirectStandardError = True}
        _xvfb = Process.Start(info)
        _xvfb.BeginErrorReadLine()
        Dim socket As String = "/tmp/.X11-unix/X" & number
        For i As Integer = 1 To 100
            If File.Exists(socket) OrElse _xvfb.HasExited Then Exit For
            Thread.Sleep(50)
        Next
        Environment.SetEnvironmentVariable("DISPLAY", ":" & number)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _xvfb IsNot Nothing AndAlso Not _xvfb.HasExited Then
            ' TERM lets Xvfb remove its socket and lock file.
            Process.Start("kill", "-TERM " & _xvfb.Id).WaitForExit()
            If Not _xvfb.WaitForExit(5000) Then _xvfb.Kill()
        End If
    End Sub

End Class
