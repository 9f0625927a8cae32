' Lets the user pick a folder in a Windows Forms dialog and shows its path in DirectoryTextBox.
Imports System.Windows
Imports System.Windows.Forms

Public Class FileExportProcessorUI
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)        
        Using folderDialog As New FolderBrowserDialog
            ' Cancelling the dialog keeps the existing text.
            If folderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then DirectoryTextBox.Text = folderDialog.SelectedPath
        End Using
    End Sub
End Class
