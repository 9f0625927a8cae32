Imports System.ComponentModel

Partial Public Class SwAddin

    ''' <summary>
    ''' A new profile brings its own menu (its user-defined modes): the command groups are made
    ''' again from it, on the UI thread, when the application's tasks run.
    ''' </summary>
    Private Sub OnApplicationPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        If e.PropertyName <> "Profile" Then Return
        Application.EnqueueTask(Sub()
                                    TerminateCommandManager()
                                    InitializeCommandManager()
                                End Sub, "Update menus")
    End Sub

End Class
