' Closes itself when Button1 is clicked.
Imports System.Windows

Public Class LoadingWindow


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
