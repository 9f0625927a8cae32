' Obtains numbers by running an external program with its output redirected and reading lines from
' its standard output. The arguments may hold a {0} placeholder that is filled with the requested
' count: 1 for a single number, or the count for a batch, so one run of the program yields the
' whole batch. Each line that parses as an Integer is formatted through NumberFormat, and any
' other line passes through unchanged.
Imports System.Diagnostics
Imports System.Linq
Imports System.Collections.Generic

Public Class ExecutableNumberGenerator
    Inherits NumberGeneratorBase

    Private _pathToExecutable As String
    Private _arguments As String
    Private _workingDirectory As String

    Sub New(ByVal pathToExecutable As String, ByVal arguments As String, ByVal workingDirectory As String)
        _pathToExecutable = pathToExecutable
        _arguments = arguments
        _workingDirectory = workingDirectory
    End Sub

    Public ReadOnly Property PathToExecutable As String
        Get
            Return _pathToExecutable
        End Get
    End Property

    Public ReadOnly Property Arguments As String
        Get
            Return _arguments
        End Get
    End Property

    Public ReadOnly Property WorkingDirectory As String
        Get
            Return _workingDirectory
        End Get
    End Property

    Public Overrides Function GetNextNumber() As String
        Dim arguments As String = _arguments
        If Not String.IsNullOrEmpty(arguments) Then
            If arguments.Contains("{0}") Then
                ' A single-number request fills the placeholder with 1, so "-n {0}" becomes "-n
                ' 1".
                arguments = String.Format(arguments, 1)
            End If
        End If
        Dim proc As ProcessStartInfo = New ProcessStartInfo(_pathToExecutable, arguments)
        proc.CreateNoWindow = True
        proc.WindowStyle = ProcessWindowStyle.Hidden
        proc.RedirectStandardOutput = True
        proc.WorkingDirectory = _workingDirectory
        ' UseShellExecute must be False for RedirectStandardOutput to take effect.
        proc.UseShellExecute = False

        Using froghopproc As Process = Process.Start(proc)
            ' Only the first output line is taken as the number.
            Dim NewSerialNumber As String = froghopproc.StandardOutput.ReadLine
            ' The remaining output is drained before WaitForExit so the child cannot block on a
            ' full output pipe while this process waits for it.
            froghopproc.StandardOutput.ReadToEnd()
            froghopproc.WaitForExit()

            If Not NumberFormat Is Nothing Then
                Dim intvalue As Integer = 0
                If Integer.TryParse(NewSerialNumber, intvalue) Then Return NumberFormat.GetFormattedValue(intvalue)
            End If

            Return NewSerialNumber
        End Using
    End Function

    Public Overrides Function GetNumbers(count As Integer) As IEnumerable(Of String)
        Dim arguments As String = _arguments
        ' Null or empty arguments skip this check, so the program is run once and count lines are
        ' read from it.
        If Not String.IsNullOrEmpty(arguments) Then
            If arguments.Contains("{0}") Then
                arguments = String.Format(arguments, count)
            Else
                ' Without a placeholder the program cannot be told how many numbers to produce, so
                ' the base class runs it once per number.
                Return MyBase.GetNumbers(count)
            End If
        End If
        Dim proc As ProcessStartInfo = New ProcessStartInfo(_pathToExecutable, arguments)
        proc.CreateNoWindow = True
        proc.WindowStyle = ProcessWindowStyle.Hidden
        proc.RedirectStandardOutput = True
        proc.WorkingDirectory = _workingDirectory
        proc.UseShellExecute = False

        Dim numbers As New List(Of String)
        Dim i = count

        Using froghopproc As Process = Process.Start(proc)
            ' Exactly count lines are kept. If the output has fewer lines, the missing ones
            ' are added as Nothing.
            Do While i > 0
                numbers.Add(froghopproc.StandardOutput.ReadLine)
                i -= 1
            Loop
            froghopproc.StandardOutput.ReadToEnd()
            froghopproc.WaitForExit()
        End Using

        ' The Select is lazy, so formatting runs each time the result is enumerated, after the
        ' process has already exited.
        If Not NumberFormat Is Nothing Then
            Return numbers.Select(Function(number As String)
                                      Dim intvalue As Integer = 0
                                      If Integer.TryParse(number, intvalue) Then Return NumberFormat.GetFormattedValue(intvalue)
                                      Return number
                                  End Function)
        End If

        Return numbers
    End Function

End Class
