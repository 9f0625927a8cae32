' Activates a mode for callers that pass a token by delegating to the other ActivateMode overload.
' Any exception is shown to the user in a message box, and then the previous mode, when one is
' set, is activated again.
Imports System.Threading
Imports SolbeLia.Library.Application
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    Partial Public Class Application

        Public Overloads Sub ActivateMode(cancel As CancellationToken, mode As IApplicationModeDescriptor)

            ' Activates the specified mode and falls back to the previous mode on failure.
            '
            Trace.TraceInformation("Activating mode " & mode.Key, "Application")
            Try
                Me.ActivateMode(mode)
            Catch ex As Exception
                Dim message As New Text.StringBuilder()

                message.Append("Failed to activate mode ")
                message.Append(mode.Name)
                message.Append(":")
                message.Append(vbCrLf)
                message.AppendLine(ex.Message)

                ' The text reads "Failed to activate mode <Name>:" followed by the exception
                ' message on its own line.
                System.Windows.MessageBox.Show(message.ToString(), "Error", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                If PreviousMode IsNot Nothing Then
                    Me.ActivateMode(PreviousMode)
                End If
            End Try

        End Sub

    End Class

End Namespace
