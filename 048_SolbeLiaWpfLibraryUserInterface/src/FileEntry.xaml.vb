' Opens the logged file behind an entry when its text is clicked, but only if the entry has a file
' that exists on disk.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports CWS = SolbeLia

Public Class FileEntry

    Private Sub TextBlock_MouseLeftButtonDown_1(sender As Object, e As MouseButtonEventArgs)
        Dim test = TryCast(Me.DataContext, CWS.Library.FileLogEntry)

        If test IsNot Nothing Then
            If test.File IsNot Nothing Then
                If test.File.Exists Then
                    Process.Start(test.File.FullName)
                End If
            End If
        End If
    End Sub
End Class
