' Shows the full text of any exception left unhandled on the UI dispatcher thread in a warning
' box, including one rethrown when the export worker's result is read.
Imports System.Text
Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException

        Dim sb As New StringBuilder()

        sb.AppendLine("Unhandled exception occured while exporting:")
        sb.AppendLine(e.Exception.ToString)

        MessageBox.Show(sb.ToString, "Error", MessageBoxButton.OK, MessageBoxImage.Exclamation)
    End Sub

End Class
