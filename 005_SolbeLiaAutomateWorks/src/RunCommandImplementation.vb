' Base for commands that start an external program with the command's executable path and
' effective arguments. Execute polls the process until it exits, kills it if cancellation is
' requested, and throws RunningProcessFailedExecption on a non-zero exit code.
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Implementation of the command that stars the executable.
''' </summary>
Public MustInherit Class RunCommandImplementation(Of T As RunExecutableCommand)

    Inherits TypedCommandImplementation(Of T)

    Friend Sub New(info As T)
        MyBase.New(info)
    End Sub


    ''' <inheritdoc/>
    Public Overrides Sub Execute(token As System.Threading.CancellationToken)

        ' Uses the runtime type name as the trace category, so the derived command's name appears
        ' in the log.
        Trace.WriteLine("Starting process...", Me.GetType().Name)

        Dim startInfo As New ProcessStartInfo(Me.Command.PathToExecutable, Me.Command.EffectiveArguments)
        startInfo.UseShellExecute = Me.Command.UseShellExecute()
        'Starting the process.
        Using process = System.Diagnostics.Process.Start(startInfo)


            ' Waits in 250 ms steps so the token is checked about four times a second; after Kill
            ' the next wait returns True and the loop ends.
            While (process.WaitForExit(250) = False)

                Trace.WriteLine("Process not exited yet...", Me.GetType().Name)

                'Somebody raised cancellation request, kill the process.
                If (token.IsCancellationRequested) Then
                    Trace.WriteLine("Cancellation requested, killing process...", Me.GetType().Name)
                    process.Kill()
                End If

            End While

            ' Reached after a killed process too, so a cancelled run with a non-zero exit code
            ' ends in this exception.
            If (process.ExitCode <> 0) Then
                Throw New RunningProcessFailedExecption("Running executable returned non-zero exit code.")
            End If

        End Using
    End Sub

End Class
